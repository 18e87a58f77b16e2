' PrintPlaylists writes to the console, which these tests read back.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets a new instance, so every test works in its own random temporary folder.
''' </summary>
Public Class CalraTraDMSToolsTests

    ''' <summary>
    ''' The folder ends in the separator because the helper and the calls below build file paths by
    ''' plain concatenation.
    ''' </summary>
    Private ReadOnly Work As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & Path.DirectorySeparatorChar

    Private Function LoadPatchFileList(ByVal Ini As String) As String()
        Directory.CreateDirectory(Work)
        File.WriteAllText(Work & "patch.ini", Ini)
        ' The array starts with a stale entry, so the tests show that LoadPatchFileList replaces
        ' the array instead of adding to it.
        Dim files() As String = {"stale"}
        Call New HackFunctions(Work).LoadPatchFileList(New IniFile(Work & "patch.ini"), files, Work, "log.txt")
        Return files
    End Function

    <Fact>
    Public Sub PatchFileListIsReadAndLogged()
        ' Only keys under [Files] count, and key names ignore case and spaces around "=". Slot 0
        ' stays Nothing, so File1 lands at index 1.
        Assert.Equal({Nothing, "a.bin", "b.bin", "c.bin"}, LoadPatchFileList("[Other]" & vbLf & "File4=x" & vbLf & "[Files]" & vbLf & "File1=a.bin" & vbLf & "file2 = b.bin" & vbLf & "File3=c.bin"))
        ' Each file found is logged as a tab, then "File n: " and its name, one line apiece.
        Assert.Equal({vbTab & "File 1: a.bin", vbTab & "File 2: b.bin", vbTab & "File 3: c.bin"}, File.ReadAllLines(Work & "log.txt"))
    End Sub

    <Fact>
    Public Sub PatchFileListStopsAtTheFirstGap()
        Assert.Equal({Nothing, "a.bin"}, LoadPatchFileList("[Files]" & vbLf & "File1=a.bin" & vbLf & "File3=c.bin"))
        ' With no File1 the list comes back as Nothing, not as an empty array.
        Assert.Null(LoadPatchFileList("[Files]" & vbLf & "File2=b.bin"))
    End Sub

    <Fact>
    Public Sub CloneCopiesTheDeviceAndOwnsItsOptions()
        Dim device As New StorageDevice With {.DisplayName = "Cartridge", .SourceFolder = "/music", .Drive = New DriveInfo("/")}
        device.Albums.Add("Blue")
        Assert.Equal(128, device.TransCodeOptions.CurrentBitRate)
        Assert.Equal("TTS\", device.TransCodeOptions.TTSPath)

        Dim copy As StorageDevice = device.Clone()
        Dim options As StorageDevice.EncodingOptions = copy.TransCodeOptions
        options.CurrentBitRate = 320
        ' The edited options are written back to the copy. The original still reports 128, which
        ' shows the clone doesn't share its options.
        copy.TransCodeOptions = options
        Assert.Equal({"Blue"}, copy.Albums)
        Assert.Equal("Cartridge", copy.DisplayName)
        Assert.Equal("/music", copy.SourceFolder)
        ' Unlike the options, the drive is the same object in both devices.
        Assert.Same(device.Drive, copy.Drive)
        Assert.Equal("MP3", copy.TransCodeOptions.CurrentExtension)
        Assert.Equal(128, device.TransCodeOptions.CurrentBitRate)
    End Sub

    <Fact>
    Public Sub PrintPlaylistsPrintsOneLinePerAlbum()
        Dim device As New StorageDevice()
        device.Albums.Add("Blue")
        device.Albums.Add("Kind of Blue")
        Dim printed As New StringWriter()
        Dim console As TextWriter = System.Console.Out
        System.Console.SetOut(printed)
        Try
            device.PrintPlaylists(False)
        Finally
            ' Console.Out is restored in Finally because it is process-wide, and a failed print
            ' would otherwise leave later output captured.
            System.Console.SetOut(console)
        End Try
        Assert.Equal("Blue" & Environment.NewLine & "Kind of Blue" & Environment.NewLine, printed.ToString())
    End Sub

End Class
