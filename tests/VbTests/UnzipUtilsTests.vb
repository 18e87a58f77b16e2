''' <summary>
''' Checks UnzipUtils by packing a small tree and unpacking it again. ZIPFile stores entries
''' relative to the source folder with "/" between folders, and Unzip restores their contents and
''' raises Extracting as it goes. Both methods report failure as a returned message, with "" meaning
''' success. Unzip also copes with entries whose size was written after their data, and it refuses
''' any entry whose path leads out of the target folder.
''' </summary>
Public Class UnzipUtilsTests

    ' The code joins paths with "\", which MONO_IOMAP=all maps on Linux. ZIPFile compares each
    ' file's DirectoryName & "\" with the source folder, so that folder ends in "\" alone.
    Private ReadOnly Work As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & "\"
    ''' <summary>
    ''' The trailing "\" is trimmed first because on Linux it isn't a separator, so Path.Combine
    ''' would add "/" after it.
    ''' </summary>
    Private ReadOnly Source As String = Path.Combine(Work.TrimEnd("\"c), "src") & "\"

    Private Function Zipped() As String
        Directory.CreateDirectory(Work & "src\sub")
        File.WriteAllText(Work & "src\a.txt", "top")
        File.WriteAllText(Work & "src\sub\b.txt", "nested")
        Assert.Equal("", New UnzipUtils().ZIPFile(Work, Source, SearchOption.AllDirectories, "t.zip"))
        Return Work & "t.zip"
    End Function

    <Fact>
    Public Sub ZipFilePacksSubfoldersAndRefusesAMissingSource()
        Using archive As New ZipFile(Zipped())
            Dim names As New List(Of String)
            For Each entry As ZipEntry In archive
                names.Add(entry.Name)
            Next
            Assert.Contains("a.txt", names)
            Assert.Contains("sub/b.txt", names)
        End Using
        ' The message quotes the source folder exactly as it was passed, trailing "\" included.
        Assert.Equal("Source folder '" & Work & "none\' does not exist!", New UnzipUtils().ZIPFile(Work, Work & "none\", SearchOption.AllDirectories, "n.zip"))
    End Sub

    <Fact>
    Public Sub UnzipRestoresTheFilesAndRaisesExtracting()
        Dim utils As New UnzipUtils()
        Dim blocks As Integer = 0
        AddHandler utils.Extracting, Sub() blocks += 1
        Assert.Equal("", utils.Unzip(Zipped(), Work & "out"))
        Assert.Equal("top", File.ReadAllText(Work & "out\a.txt"))
        Assert.Equal("nested", File.ReadAllText(Work & "out\sub\b.txt"))
        ' The test checks only that Extracting fired at least once, not how many times.
        Assert.True(blocks > 0)
    End Sub

    ' A stream that can't seek makes ZipOutputStream write each entry's size after its data, so
    ' the entry's header gives its size as unknown.
    Private Class UnseekableStream
        Inherits MemoryStream
        Public Overrides ReadOnly Property CanSeek As Boolean = False
    End Class

    <Fact>
    Public Sub UnzipRestoresAnEntryOfUnknownSize()
        Dim streamed As New UnseekableStream()
        Using zip As New ZipOutputStream(streamed)
            zip.PutNextEntry(New ZipEntry("s.txt"))
            ' These two bytes are read back as the text "ST" at the end.
            zip.Write({83, 84}, 0, 2)
        End Using
        Directory.CreateDirectory(Work)
        ' MemoryStream.ToArray still works after the Using block has closed the stream.
        File.WriteAllBytes(Work & "s.zip", streamed.ToArray())
        Assert.Equal("", New UnzipUtils().Unzip(Work & "s.zip", Work & "out"))
        Assert.Equal("ST", File.ReadAllText(Work & "out\s.txt"))
    End Sub

    <Fact>
    Public Sub UnzipRefusesAnEntryOutsideTheFolderAndAMissingArchive()
        Directory.CreateDirectory(Work)
        Using zip As New ZipOutputStream(File.Create(Work & "evil.zip"))
            zip.PutNextEntry(New ZipEntry("../evil.txt"))
            zip.Write({65}, 0, 1)
        End Using
        Assert.Contains("lies outside folder", New UnzipUtils().Unzip(Work & "evil.zip", Work & "out"))
        ' The refused entry must not have been written beside the target folder.
        Assert.False(File.Exists(Work & "evil.txt"))
        Assert.Contains("none.zip", New UnzipUtils().Unzip(Work & "none.zip", Work & "out"))
    End Sub

    <Fact>
    Public Sub EnsureFilePathExistsCreatesEveryFolder()
        Call New UnzipUtils().EnsureFilePathExists(Work & "x\y\z\file.txt")
        Assert.True(Directory.Exists(Work & "x\y\z"))
    End Sub

End Class
