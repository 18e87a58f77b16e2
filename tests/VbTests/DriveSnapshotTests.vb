Public Class DriveSnapshotTests

    ' A USB disk with two partitions, one without a logical disk; a disk with no partitions; a
    ' disk with no Signature.
    Private Const Disks As String =
        "<WMI>" &
        "<Win32_DiskDrive Index='1' DeviceID='\\.\PHYSICALDRIVE1' Caption='USB Cartridge' Signature='-2' SerialNumber=' XYZ123 '" &
        " PNPDeviceID='USBSTOR\DISK&amp;VEN_A&amp;PROD_B&amp;REV_1\XYZ123&amp;0'>" &
        "<Win32_DiskPartition DeviceID='Disk #1, Partition #0'><Win32_LogicalDisk DeviceID='E:' VolumeSerialNumber='1A2B3C4D'/></Win32_DiskPartition>" &
        "<Win32_DiskPartition DeviceID='Disk #1, Partition #1'/>" &
        "</Win32_DiskDrive>" &
        "<Win32_DiskDrive Index='2' DeviceID='\\.\PHYSICALDRIVE2' Caption='Blank Disk' Signature='255' PNPDeviceID='IDE\DISK\2'/>" &
        "<Win32_DiskDrive Index='0' DeviceID='\\.\PHYSICALDRIVE0' Caption='Unsigned Disk' PNPDeviceID='SCSI\DISK\0'/>" &
        "</WMI>"

    Private ReadOnly LogDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & Path.DirectorySeparatorChar

    Public Sub New()
        Directory.CreateDirectory(LogDir)
        File.WriteAllText(LogDir & "wmi.xml", Disks)
        Environment.SetEnvironmentVariable("WMI_STANDIN", LogDir & "wmi.xml")
    End Sub

    <Fact>
    Public Sub SnapshotHoldsOneEntryPerPartitionOrBareDisk()
        Dim disks() As DriveSnapshot.DiskSnapshot = Nothing
        ' An empty string back means the snapshot succeeded. A failure returns its message
        ' instead, as the missing-file test shows.
        Assert.Equal("", New DriveSnapshot().TakeDriveSnapshot(LogDir, "log.txt", disks))

        ' Entries 1 to 3 are the two partitions of disk 1 followed by disk 2, which has no
        ' partitions.
        Assert.Equal(3, disks.GetUpperBound(0))
        Assert.Equal("1", disks(1).DeviceID)
        Assert.Equal("E:", disks(1).DriveLetter)
        Assert.Equal("1A2B3C4D", disks(1).PartitionSerialNumber)
        ' The disk serial is the Signature in hex: -2 gives FFFFFFFE as a 32-bit value, and 255
        ' gives FF.
        Assert.Equal("FFFFFFFE", disks(1).DiskSerialNumber)
        Assert.Equal("Disk #1, Partition #1", disks(2).PartitionID)
        ' A partition with no logical disk gets placeholder texts for its letter and serial.
        Assert.Equal("<NOT ASSIGNED>", disks(2).DriveLetter)
        Assert.Equal("<New Volume>", disks(2).PartitionSerialNumber)
        Assert.Equal("2", disks(3).DeviceID)
        ' A disk with no partitions gets PartitionID -1.
        Assert.Equal("-1", disks(3).PartitionID)
        Assert.Equal("FF", disks(3).DiskSerialNumber)
        ' The drive serial is logged from SerialNumber with its surrounding spaces trimmed.
        Assert.Contains("Drive Serial: XYZ123" & Environment.NewLine, File.ReadAllText(LogDir & "log.txt"))
    End Sub

    <Fact>
    Public Sub SnapshotToMyDocumentsHandsBackTheSameEntries()
        Dim disks() As DriveSnapshot.DiskSnapshot = Nothing
        Assert.True(New DriveSnapshot().TakeDriveSnapshot(disks))
        Assert.Equal(3, disks.GetUpperBound(0))
        Assert.Equal("Blank Disk", disks(3).DiskName)
    End Sub

    <Fact>
    Public Sub MissingStandInFileComesBackAsTheMessageAndLookupsFindNothing()
        Environment.SetEnvironmentVariable("WMI_STANDIN", LogDir & "none.xml")
        Dim snapshot As New DriveSnapshot()
        ' XDocument.Load fails on the missing file, and its message, which names the file, is
        ' returned rather than thrown.
        Assert.Contains("none.xml", snapshot.TakeDriveSnapshot(LogDir, "log.txt"))
        Assert.Equal("", snapshot.GetDMSDiskID("E:"))
        Assert.Equal("", snapshot.GetPhtSysDrive("1"))
        Assert.Equal("", snapshot.GetPhtDtaDrive("1"))
    End Sub

    <Fact>
    Public Sub DiskIDIsFoundByLetterOrCaption()
        Dim snapshot As New DriveSnapshot()
        snapshot.TakeDriveSnapshot(LogDir, "log.txt")
        Assert.Equal("1", snapshot.GetDMSDiskID("E:"))
        Assert.Equal("2", snapshot.GetDMSDiskID("Blank Disk"))
        Assert.Equal("", snapshot.GetDMSDiskID("Z:"))
        Assert.Equal("", snapshot.GetPhtSysDrive("1"))
        Assert.Equal("", snapshot.GetPhtDtaDrive("1"))
    End Sub

    <Fact>
    Public Sub AppendToLogAppendsAndFailsForAMissingFolder()
        Dim snapshot As New DriveSnapshot()
        Assert.True(snapshot.AppendToLog(LogDir, "a.txt", "one"))
        Assert.True(snapshot.AppendToLog(LogDir, "a.txt", "two"))
        Assert.Equal({"one", "two"}, File.ReadAllLines(LogDir & "a.txt"))
        Assert.False(snapshot.AppendToLog(LogDir & "missing" & Path.DirectorySeparatorChar, "a.txt", "three"))
    End Sub

End Class
