''' <summary>
''' Runs one job of each part, from the repository's root, on the stand-ins the README names.
''' </summary>
Module Program

    Sub Main()
        Dim work As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(work)

        ' CyriVia: a drive snapshot of the disks in WMI_STANDIN (example/wmi.xml).
        Dim snapshot As New CyriVia.DriveSnapshot()
        Dim disks() As CyriVia.DriveSnapshot.DiskSnapshot = Nothing
        snapshot.TakeDriveSnapshot(work & "/", "snapshot.log", disks)
        For i As Integer = 1 To disks.GetUpperBound(0)
            Console.WriteLine("Snapshot {0}: disk {1} '{2}', partition '{3}', drive {4}, disk serial {5}", i, disks(i).DeviceID, disks(i).DiskName, disks(i).PartitionID, disks(i).DriveLetter, disks(i).DiskSerialNumber)
        Next
        Console.WriteLine("GetDMSDiskID(""E:""): " & snapshot.GetDMSDiskID("E:"))

        ' CDDBCONTROLLib: the CD database control's URL manager.
        CddbControl.Control.Install()
        Dim manager As New CDDBCONTROLLib.CddbURLManagerClass()
        Dim disc As New CddbControl.Disc()
        manager.SubmitURL(disc, New CddbControl.URL With {.Href = "http://covers.example/night-drive.jpg", .Type = "Cover"})
        manager.SubmitURL(disc, New CddbControl.URL With {.Href = "http://info.example/night-drive", .Type = "Info"})
        For Each cover As CddbControl.URL In manager.GetCoverURLs(disc)
            Console.WriteLine("Cover URL: " & cover.Href)
        Next

        ' CalraTraDMSHackWizard: pack example/pack and unpack it into a fresh folder.
        Dim zip As New CalraTra.DMS_Hack_Wizard.UnzipUtils()
        Console.WriteLine("ZIPFile: '" & zip.ZIPFile(work & "\", Path.GetFullPath("example/pack") & "\", SearchOption.AllDirectories, "pack.zip") & "'")
        Console.WriteLine("Unzip: '" & zip.Unzip(work & "\pack.zip", work & "\unpacked") & "'")
        For Each unpacked As String In Directory.GetFiles(work & "/unpacked", "*", SearchOption.AllDirectories)
            Console.WriteLine("Unpacked: " & unpacked)
        Next

        ' PellarioPartition: format the stand-in image of drive E: as PHTDTA.
        Using image As FileStream = File.Create(Path.Combine(Environment.GetEnvironmentVariable("DRIVE_IMAGES"), "E.img"))
            image.SetLength(40 << 20)
        End Using
        Console.WriteLine("formatDisk(E:, PHTDTA): " & New PellarioPartition.Tools().formatDisk(CSByte(AscW("E"c)), PellarioPartition.Tools.FORMAT_AS_PHTDTA))

        ' CalraTraDMSTools: a patch list, and a device's album listing.
        Dim patchFiles() As String = Nothing
        Call New CalraTra.DMSTools.HackFunctions(work).LoadPatchFileList(New CalraTra.DMSManager.IniFile("example/patch.ini"), patchFiles, work & "/", "patch.log")
        For i As Integer = 1 To patchFiles.GetUpperBound(0)
            Console.WriteLine("Patch file " & i & ": " & patchFiles(i))
        Next
        Dim device As New CalraTra.DMSTools.StorageDevice With {.DisplayName = "Cartridge"}
        device.Albums.Add("Night Drive")
        device.Albums.Add("Road Songs")
        Console.WriteLine("Album listing:")
        device.PrintPlaylists(False)
    End Sub

End Module
