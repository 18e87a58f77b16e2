' Extracts a zip archive into a folder and rebuilds its subfolders, packs a folder's files into a
' new archive, and copies an installed file into a time-stamped backup folder. Each of these
' returns an empty string on success and an error text on failure, and does not throw. Unzip reads
' entries in order from a ZipInputStream. For each entry it checks that the resolved target stays
' under the target folder, lets EnsureFilePathExists create any missing folders, and copies the
' data in blocks. ZIPFile walks the source folder's files and writes a folder entry before the
' files of each new subfolder.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Public Class UnzipUtils

    ''' <summary>
    ''' Raised after each block is written during extraction, so a listener can show progress. It
    ''' carries no data.
    ''' </summary>
    Public Event Extracting()

#Region "Unzip Files into folder structure"

    ''' <summary>
    ''' Returns "" when every entry is written, or the exception's Message. Entries written before a
    ''' failure stay on disk. Entries whose names end in a separator only create folders.
    ''' </summary>
    Public Function Unzip(ByVal ZipFile As String, ByVal UnzipToFolder As String) As String

        Dim zipStream As ZipInputStream = Nothing
        Dim zippedFile As ZipEntry
        Dim UnzippedStream As System.IO.BinaryWriter = Nothing
        Dim UnzipToStream As System.IO.FileStream = Nothing
        Dim sRet As String = ""
        Dim sDir As String = ""
        Dim sCurFile As String = ""
        Dim iCurByte As Integer

        Try

            zipStream = New ZipInputStream(File.OpenRead(ZipFile))

            Do

                zippedFile = zipStream.GetNextEntry

                If zippedFile Is Nothing Then Exit Do

                iCurByte = CInt(zippedFile.Size)

                sCurFile = zippedFile.Name

                ' Zip entry names use "/". Converting them lets the "\" joins and the
                ' EndsWith("\") folder test below work.
                If sCurFile.Contains("/") Then sCurFile = sCurFile.Replace("/", "\")

                ' Entry names are joined straight onto the folder, so it needs a trailing
                ' separator. After the first entry it already has one.
                If Not UnzipToFolder.EndsWith("\") Then UnzipToFolder = UnzipToFolder & "\"
                ' An entry name such as "..\x.txt" resolves outside the folder. The throw is
                ' caught below and returned as the message.
                If Not IsInsideFolder(UnzipToFolder, UnzipToFolder & sCurFile) Then
                    Throw New IOException("Zip entry '" & zippedFile.Name & "' lies outside folder '" & UnzipToFolder & "'.")
                End If
                ' Creates every folder before the last "\". For a folder entry "sub\", the last
                ' part is empty, so "sub\" itself is created.
                EnsureFilePathExists(UnzipToFolder & sCurFile)

                If Not sCurFile.EndsWith("\") Then

                    ' FileMode.Create overwrites a file that already exists.
                    UnzipToStream = New System.IO.FileStream(UnzipToFolder & sCurFile, System.IO.FileMode.Create)
                    ' The encoding only affects string writes. The byte-array writes below copy
                    ' the bytes unchanged.
                    UnzippedStream = New System.IO.BinaryWriter(UnzipToStream, System.Text.Encoding.ASCII)

                    ' A VB bound of 2048 gives 2049 elements. Length is used as the count, so the
                    ' whole buffer is filled.
                    Dim sByteBlock(2048) As Byte
                    ' The declared size only decides whether the first read happens: an empty entry
                    ' skips it, and an unknown size (-1, for entries written as a stream) reads too.
                    ' After that, the loop ends when Read returns 0.
                    Do While iCurByte <> 0
                        iCurByte = zipStream.Read(sByteBlock, 0, sByteBlock.Length)
                        ' The final Read returns 0, so this last Write writes nothing.
                        UnzippedStream.Write(sByteBlock, 0, iCurByte)
                        RaiseEvent Extracting()
                    Loop

                    UnzippedStream.Flush()
                    UnzipToStream.Flush()

                    UnzippedStream.Close()
                    UnzipToStream.Close()

                End If

            Loop Until zippedFile Is Nothing

            zipStream.Close()
            zipStream.Dispose()

        Catch ex As Exception
            ' Closes whatever was open when the exception hit, so the target file and the archive
            ' are not left locked.
            If Not UnzippedStream Is Nothing Then UnzippedStream.Close()
            If Not UnzipToStream Is Nothing Then UnzipToStream.Close()
            If Not zipStream Is Nothing Then zipStream.Close()
            sRet = ex.Message
        End Try

        Return sRet

    End Function

    ''' <summary>
    ''' Both paths go through GetFullPath, so ".." segments collapse before the comparison. For
    ''' example, base "C:\out\" and target "C:\out\..\x.txt" give "C:\x.txt", which returns False.
    ''' The comparison ignores case.
    ''' </summary>
    Private Function IsInsideFolder(ByVal BaseFolder As String, ByVal TargetPath As String) As Boolean
        Dim sBase As String = Path.GetFullPath(BaseFolder)
        ' The trailing separator stops "C:\App" from matching "C:\AppOld\x". GetFullPath gives the
        ' platform's separator, so that is the one appended.
        If Not sBase.EndsWith(Path.DirectorySeparatorChar) Then sBase = sBase & Path.DirectorySeparatorChar
        Return Path.GetFullPath(TargetPath).StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function

#End Region

#Region "Zip Multiple Files"

    ''' <summary>
    ''' DestinationFolder is joined directly to ZipFileName, and SourceFolder is compared with
    ''' folder names ending in "\", so both need a trailing "\". For example, with SourceFolder
    ''' "C:\src\", the file "C:\src\a\b.txt" gives folder "a/" and entry "a/b.txt".
    ''' </summary>
    Public Function ZIPFile(ByVal DestinationFolder As String, _
                            ByVal SourceFolder As String, _
                            ByVal SearchOption As SearchOption, _
                            ByVal ZipFileName As String) As String

        Dim strFiles() As String
        Dim stream As ZipOutputStream = Nothing
        Dim sRet As String = ""
        Dim sLevel As String = ""

        Try

            If IO.Directory.Exists(SourceFolder) Then

                strFiles = IO.Directory.GetFiles(SourceFolder, "*.*", SearchOption)

                stream = New ZipOutputStream(File.Create(DestinationFolder & ZipFileName))

                For Each filename As String In strFiles

                    Dim curFile As New System.IO.FileInfo(filename)

                    Dim sCurDir As String = curFile.DirectoryName & "\"

                    ' Files directly in SourceFolder skip the folder-entry step and take the
                    ' current sLevel as their name prefix.
                    If sCurDir <> SourceFolder Then

                        Dim sSubFolder As String = sCurDir.Substring(SourceFolder.Length)

                        sSubFolder = sSubFolder.Replace("\", "/")

                        ' The folder entry is written once, for the first file of each folder.
                        If sSubFolder <> sLevel Then

                            sLevel = sSubFolder

                            ' A name ending in "/" marks a directory entry in the archive.
                            Dim folderEntry As ZipEntry = New ZipEntry(sSubFolder)

                            stream.PutNextEntry(folderEntry)

                        End If

                    End If

                    Dim entry As ZipEntry = New ZipEntry(sLevel & Path.GetFileName(filename))

                    ' Stamps the packing time, not the file's own write time.
                    entry.DateTime = DateTime.Now

                    stream.PutNextEntry(entry)

                    Using File As System.IO.FileStream = System.IO.File.OpenRead(filename)
                        ' Starting at 1 makes the loop read at least once. The loop ends when Read
                        ' returns 0.
                        Dim i As Integer = 1
                        Dim bytes(2048) As Byte
                        Do While i > 0
                            i = File.Read(bytes, 0, bytes.Length)
                            stream.Write(bytes, 0, i)
                        Loop
                    End Using

                Next  'filename

                'Finish/Close arcive
                stream.Close()

            Else

                ' The archive is not created in this case.
                sRet = "Source folder '" & SourceFolder & "' does not exist!"

            End If  'IO.Directory.Exists(SourceFolder)

        Catch ex As Exception

            sRet = ex.Message
            ' Closes the partial archive. The file stays on disk.
            If Not stream Is Nothing Then stream.Close()

        End Try

        Return sRet

    End Function

    ''' <summary>
    ''' Builds the backup folder name from TimeStamp's day, month, year and long time, with ":"
    ''' replaced because it is not allowed in folder names. Returns "" or the full ex.ToString text.
    ''' </summary>
    Private Function BackUpFile(ByVal StartupPath As String, ByVal UpgradeFile As UpdateFile, ByVal strFileName As String, ByVal TimeStamp As Date) As String

        Dim sBackupFolder As String = StartupPath & "\Backups\Backup_" & Day(TimeStamp) & "_ " & Month(TimeStamp) & "_" & Year(TimeStamp) & "_" & Format(TimeStamp, "Long Time").Replace(":", "_") & "\"

        Dim sRet As String = ""
        Dim strExistingFile As String = ""

        ' An InstallTo of "\" means the file lives in StartupPath itself, so no subfolder is
        ' added. For example, "Plugins" gives "...\Backup_...\Plugins\".
        If UpgradeFile.InstallTo.Trim <> "\" Then sBackupFolder = sBackupFolder & UpgradeFile.InstallTo.Trim

        If Not sBackupFolder.EndsWith("\") Then sBackupFolder = sBackupFolder & "\"

        strExistingFile = StartupPath

        If Not strExistingFile.EndsWith("\") Then strExistingFile = strExistingFile & "\"

        strExistingFile = strExistingFile & UpgradeFile.InstallTo.Trim

        If Not strExistingFile.EndsWith("\") Then strExistingFile = strExistingFile & "\"


        ' If creating the folder fails, sRet is set and the copy below is skipped.
        If Not IO.Directory.Exists(sBackupFolder) Then
            Try
                IO.Directory.CreateDirectory(sBackupFolder)
            Catch ex As Exception
                sRet = ex.ToString()
            End Try
        End If

        If strFileName.Contains("/") Then strFileName = strFileName.Replace("/", "\")

        If sRet = "" Then

            Try
                ' A file that does not exist yet is not an error and is simply not backed up. An
                ' existing backup copy is overwritten.
                If System.IO.File.Exists(strExistingFile.Trim & strFileName) Then System.IO.File.Copy(strExistingFile.Trim & strFileName, sBackupFolder.Trim & strFileName, True)
            Catch ex As Exception
                sRet = ex.ToString
            End Try

        End If

        Return sRet

    End Function

#End Region

#Region "File Path Handling"

    ''' <summary>
    ''' The last "\" segment is taken as a file name and is not created. Creation errors are
    ''' swallowed, so a later file open is what reports the failure.
    ''' </summary>
    Public Sub EnsureFilePathExists(ByVal FullPathAndFileName As String)

        'Pretty sweet =)
        'Pass in a string like so c:\MyDir\MyFile.txt
        'If the directories in the string don't already exist
        'They will be created. It works, just pass in a path/file

        Dim sDirParts() As String = FullPathAndFileName.Split("\"c)
        Dim sDirSoFar As String = ""

        For i As Long = LBound(sDirParts) To (UBound(sDirParts) - 1)
            sDirSoFar = sDirSoFar & sDirParts(CInt(i)) & "\"
            If Not IO.Directory.Exists(sDirSoFar) Then
                Try
                    IO.Directory.CreateDirectory(sDirSoFar)
                Catch ex As Exception

                End Try
            End If
        Next


    End Sub

#End Region

End Class
