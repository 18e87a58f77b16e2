' Builds an in-memory table of the machine's disks, partitions and logical drives from WMI, writes
' a trace of that walk to a text log, and answers lookups against the table. A TakeDriveSnapshot
' call must run first. It clears the shared Attached_Disks array and refills it with one entry for
' each disk that has no partitions and one for each partition, carrying the drive letter when the
' partition has a logical disk. Disks without a signature are left out. The lookup methods read
' only that array, and the two volume-label lookups open candidate drives with
' System.IO.DriveInfo.
Option Strict Off
Option Explicit On 

''' <summary>
''' Holds the most recent disk snapshot in Attached_Disks and answers lookups against it. The
''' lookup methods find nothing while it holds no entry.
''' </summary>
Public Class DriveSnapshot


    'Disk Maps to Pellario Hack Media disk identifiers

    Private Attached_Disks() As DiskSnapshot
    ''' <summary>
    ''' One row of the snapshot, filled from a Win32_DiskDrive instance and, where present, its
    ''' partition and logical disk.
    ''' </summary>
    Structure DiskSnapshot

        Dim DiskName As String            'Disk Caption Name, ie: "Hitachi HDT732516DL380 SCSI Disk Device"
        ''' <summary>
        ''' The snapshot stores the disk's WMI Index here as a string, so lookups compare against
        ''' values such as "0" or "1".
        ''' </summary>
        Dim DeviceID As String            'Disk identifier for PHT iCopy
        ''' <summary>
        ''' Set to "-1" when the disk has no partitions at all.
        ''' </summary>
        Dim PartitionID As String         'Disk partition ID from WMI "Win32_DiskPartition.DeviceID"
        ''' <summary>
        ''' Holds "" for a disk with no partitions, "&lt;NOT ASSIGNED&gt;" for a partition without a
        ''' logical disk, and otherwise the logical disk DeviceID such as "E:".
        ''' </summary>
        Dim DriveLetter As String         'Drive letter on W32OS (device namespace)
        Dim DiskSerialNumber As String    'Hex conversion of Win32_DiskDrive.Signature (unique, but of the disk name - supposedly its a "Signature" too!
        Dim PartitionSerialNumber As String 'Logical disk volume serial number (same as in Win32_LogicalToPartition ASSOC query as "VolumeSerialNumber"
        Dim PNPDeviceID As String         'Windows 7 64 uses these as guids for physical devices (i.e. the USB devices)

    End Structure

    ''' <summary>
    ''' Appends one line to the file at LogDir &amp; LogFile, so LogDir needs its own trailing
    ''' separator. It returns False only when the write throws, for example because the folder does
    ''' not exist. An empty or Nothing LogFile writes nothing and still returns True.
    ''' </summary>
    Public Function AppendToLog(ByVal LogDir As String, ByVal LogFile As String, ByVal LogText As String) As Boolean

        Dim retVal As Boolean = True

        Try

        If LogFile > "" Then
                ' Opening in append mode creates the file when it is missing. It keeps earlier
                ' snapshots' text in place.
                Using SWO As System.IO.StreamWriter = New System.IO.StreamWriter(LogDir & LogFile, True)
                    SWO.WriteLine(LogText)
                End Using
            End If

        Catch objException As Exception

            ' On failure the line goes to the debug output instead, so the text is not lost while
            ' debugging.
            Debug.Print(LogText)
            retVal = False

        End Try

        Return retVal

    End Function

    ''' <summary>
    ''' Runs a snapshot logged to a fixed file under My Documents and hands back the filled array.
    ''' The inner call's error message is not examined, so the result is True even when the snapshot
    ''' stopped early. In that case the array holds whatever was collected before the error.
    ''' </summary>
    Public Function TakeDriveSnapshot(ByRef SnapshotArray() As DiskSnapshot) As Boolean

        Call Me.TakeDriveSnapshot(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\" & "PellarioHack Media Manager\Logs\", "Drive_Snapshot.txt")
        SnapshotArray = Attached_Disks
        Return True

    End Function

    ''' <summary>
    ''' Refills Attached_Disks and returns "" on success or the exception message on failure. Two
    ''' WMI enumerations of Win32_DiskDrive are made. The first only dumps properties to the
    ''' console. The second walks each disk to its partitions and their logical disks, appending
    ''' entries as it goes.
    ''' </summary>
    Public Function TakeDriveSnapshot(ByVal Logdir As String, ByVal Logfile As String) As String

        Dim returnMsg As String = ""

        Try

            Dim strComputer As Object
            Dim objNamedValueSet As Object

            Dim wmiService As Object
            Dim colItems As Object

            Dim counter As Integer
            Dim objItems As WbemScripting.SWbemObjectSet
            Dim BFirst As Boolean
            Dim objItem As WbemScripting.SWbemObject

            Dim tblObjItems As WbemScripting.SWbemObjectSet
            Dim objTblItem As WbemScripting.SWbemObject

            Dim objLogItems As WbemScripting.SWbemObjectSet
            Dim objLogItem As WbemScripting.SWbemObject

            Dim wmiPhysToLogAssociatorQueryString, wmiLogToPartAssociatorQueryString As String

            Dim driveSignatureInteger As Integer
            Dim drivesignatureBytes() As Byte

            Dim driveserial As String
            Dim driveSignature As UInt32

            Dim DeviceGUID As String

            'Reset our array of disk identifiers
            Attached_Disks = Nothing

            ' This set drives the second loop. The connection made just below is reused for the
            ' ASSOCIATORS queries.
            objItems = GetObject("winmgmts:{impersonationLevel=impersonate}").InstancesOf("Win32_DiskDrive")
            counter = 0
            objNamedValueSet = GetObject("winmgmts:{impersonationLevel=Impersonate}")    'Connects to the default named value set

            AppendToLog(Logdir, Logfile, vbCrLf & vbCrLf & "Win32_Drive List")
            AppendToLog(Logdir, Logfile, "----------------")
            AppendToLog(Logdir, Logfile, "")

            BFirst = True
            strComputer = "."

            wmiService = GetObject("winmgmts:{impersonationLevel=impersonate}!\\" & strComputer & "\root\cimv2")
            colItems = wmiService.ExecQuery("Select * from Win32_DiskDrive")

            Dim item As Object
            For Each item In colItems

                ' Capabilities can be missing on some disks, which makes LBound throw. The empty
                ' handler lets the dump continue with the remaining properties.
                Try

                    Console.WriteLine("Bytes Per Sector: " & vbTab & item.BytesPerSector)

                    For i As Integer = LBound(item.Capabilities) To UBound(item.Capabilities)
                        Console.WriteLine("Capabilities: " & vbTab & item.Capabilities(i))
                    Next

                Catch

                End Try

                Console.WriteLine("Caption: " & vbTab & item.Caption)
                Console.WriteLine("Device ID: " & vbTab & item.DeviceID)
                Console.WriteLine("Index: " & vbTab & item.Index)
                Console.WriteLine("Interface Type: " & vbTab & item.InterfaceType)
                Console.WriteLine("Manufacturer: " & vbTab & item.Manufacturer)
                Console.WriteLine("Media Loaded: " & vbTab & item.MediaLoaded)
                Console.WriteLine("Media Type: " & vbTab & item.MediaType)
                Console.WriteLine("Model: " & vbTab & item.Model)
                Console.WriteLine("Name: " & vbTab & item.Name)
                Console.WriteLine("Partitions: " & vbTab & item.Partitions)
                Console.WriteLine("PNP DeviceID: " & vbTab & item.PNPDeviceID)
                Console.WriteLine("SCSI Bus: " & vbTab & item.SCSIBus)
                Console.WriteLine("SCSI Logical Unit: " & vbTab & item.SCSILogicalUnit)
                Console.WriteLine("SCSI Port: " & vbTab & item.SCSIPort)
                Console.WriteLine("SCSI TargetId: " & vbTab & item.SCSITargetId)
                Console.WriteLine("Sectors Per Track: " & vbTab & item.SectorsPerTrack)
                Console.WriteLine("Signature: " & vbTab & item.Signature)
                Console.WriteLine("Size: " & vbTab & item.Size)
                Console.WriteLine("Status: " & vbTab & item.Status)
                Console.WriteLine("Total Cylinders: " & vbTab & item.TotalCylinders)
                Console.WriteLine("Total Heads: " & vbTab & item.TotalHeads)
                Console.WriteLine("Total Sectors: " & vbTab & item.TotalSectors)
                Console.WriteLine("Total Tracks: " & vbTab & item.TotalTracks)
                Console.WriteLine("Tracks Per Cylinder: " & vbTab & item.TracksPerCylinder)

                Dim USBStorPNPDeviceID As String
                USBStorPNPDeviceID = item.PNPDeviceID
                ' For USB storage the ID is split on both "\" and "&" and the second-to-last part
                ' is kept. For example, "USBSTOR\DISK&VEN_A&PROD_B\123&0" splits into USBSTOR,
                ' DISK, VEN_A, PROD_B, 123, 0, giving "123".
                If USBStorPNPDeviceID.ToUpper.StartsWith("USBSTOR") Then

                    Dim PNPDeviceIDParts() As String
                    PNPDeviceIDParts = item.PNPDeviceID.Split("\&".ToCharArray())
                    DeviceGUID = PNPDeviceIDParts(PNPDeviceIDParts.Length - 2)

                End If         'UsbStor


            Next

            'Second Section - based on the above disk attribute information collected
            'join the partitions and logical disks relating to the devices so we get
            'the logical drive from WMI, each partition attached and its associated disk name.

            For Each objItem In objItems

                ' BFirst only picks the wording of the log header: the first disk logs "Starting",
                ' later ones "Next".
                If BFirst = True Then
                    BFirst = False
                    AppendToLog(Logdir, Logfile, vbTab & vbTab & "Starting device evaluation:")
                Else
                    AppendToLog(Logdir, Logfile, vbTab & vbTab & "Next device evaluation:")
                End If


                AppendToLog(Logdir, Logfile, vbTab & vbTab & "Determining device signature...")
                ' A disk whose Signature is DBNull gets no snapshot entry at all, so it cannot be
                ' found by any lookup.
                If objItem.signature IsNot DBNull.Value Then
                    driveSignatureInteger = CInt(objItem.signature)
                    ' The signed value is reinterpreted as unsigned through its four bytes before
                    ' Hex is applied. For example, -2 becomes bytes FE FF FF FF, then 4294967294,
                    ' logged and stored as "FFFFFFFE".
                    drivesignatureBytes = BitConverter.GetBytes(driveSignatureInteger)
                    driveSignature = 0
                    If drivesignatureBytes.Length > 0 Then driveSignature = BitConverter.ToUInt32(drivesignatureBytes, 0)
                    AppendToLog(Logdir, Logfile, vbTab & vbTab & "done.")

                    AppendToLog(Logdir, Logfile, vbTab & "Disk ID: " & objItem.index)
                    AppendToLog(Logdir, Logfile, vbTab & "Disk Name: " & objItem.caption)
                    AppendToLog(Logdir, Logfile, vbTab & "PnP Device: " & objItem.pnpdeviceid)
                    AppendToLog(Logdir, Logfile, vbTab & "Disk Signature (not serial!): " & Hex(driveSignature))

                    driveserial = New USBSerialNumber().getDiskSerialNo(CType(objItem.index, Integer))
                    AppendToLog(Logdir, Logfile, vbTab & "Drive Serial: " & driveserial)

                    ' The WQL walks from the physical disk to its partitions through the
                    ' Win32_DiskDriveToDiskPartition association.
                    wmiPhysToLogAssociatorQueryString = _
                        "ASSOCIATORS OF {Win32_DiskDrive.DeviceID='" & _
                                            objItem.DeviceID & _
                                    "'} WHERE AssocClass = Win32_DiskDriveToDiskPartition"

                    tblObjItems = objNamedValueSet.ExecQuery(wmiPhysToLogAssociatorQueryString)

                    ' A disk with no partitions still gets one row so that lookups by caption can
                    ' find it.
                    If tblObjItems.Count = 0 Then
                        AppendToLog(Logdir, Logfile, vbTab & vbTab & "No disk partitions available for device.")
                        counter = counter + 1
                        ' counter is raised before each ReDim Preserve, so the first row lands at
                        ' index 1. For example, a partitionless disk fills slot 1, and a following
                        ' disk with two partitions fills slots 2 and 3.
                        ReDim Preserve Attached_Disks(counter)
                        Attached_Disks(counter).DeviceID = objItem.index
                        Attached_Disks(counter).PartitionID = -1
                        Attached_Disks(counter).PartitionSerialNumber = "<No partitions on the disk!>"
                        Attached_Disks(counter).DriveLetter = ""
                        Attached_Disks(counter).DiskName = objItem.caption
                        Attached_Disks(counter).DiskSerialNumber = Hex(driveSignature)
                        Attached_Disks(counter).PNPDeviceID = objItem.pnpdeviceid
                    End If

                    For Each objTblItem In tblObjItems


                        AppendToLog(Logdir, Logfile, vbCrLf & vbTab & vbTab & "Partitions List")
                        AppendToLog(Logdir, Logfile, vbTab & vbTab & "---------------")

                        ' The slot for this partition is claimed here. Both the no-logical-disk
                        ' branch and the logical-disk loop below write into it.
                        counter = counter + 1

                        AppendToLog(Logdir, Logfile, vbCrLf & vbTab & vbTab & "(Debugging: About to Query WMI for Logical Disks)")

                        wmiLogToPartAssociatorQueryString = _
                                "ASSOCIATORS OF {Win32_DiskPartition.DeviceID='" & _
                                                    objTblItem.DeviceID & _
                                            "'} WHERE AssocClass = Win32_LogicalDiskToPartition"


                        objLogItems = objNamedValueSet.execquery(wmiLogToPartAssociatorQueryString)
                        AppendToLog(Logdir, Logfile, vbCrLf & vbTab & vbTab & "(Debugging: ..Query Complete)")

                        ' A partition without a logical disk is kept with placeholder text. That
                        ' lets it be listed without a drive to open.
                        If objLogItems.Count = 0 Then
                            AppendToLog(Logdir, Logfile, vbTab & vbTab & "No logical disks available for device partitions.")
                            ReDim Preserve Attached_Disks(counter)
                            Attached_Disks(counter).DeviceID = objItem.index
                            Attached_Disks(counter).DiskName = objItem.caption
                            Attached_Disks(counter).PartitionID = objTblItem.deviceid
                            Attached_Disks(counter).DriveLetter = "<NOT ASSIGNED>"
                            Attached_Disks(counter).PartitionSerialNumber = "<New Volume>"
                            Attached_Disks(counter).DiskSerialNumber = Hex(driveSignature)
                            Attached_Disks(counter).PNPDeviceID = objItem.pnpdeviceid

                        End If

                        For Each objLogItem In objLogItems

                            AppendToLog(Logdir, Logfile, vbTab & vbTab & "Partition: " & objTblItem.deviceid)
                            AppendToLog(Logdir, Logfile, vbTab & vbTab & "Drive: " & objLogItem.deviceid)
                            If objLogItem.VolumeSerialNumber IsNot DBNull.Value Then
                                AppendToLog(Logdir, Logfile, vbTab & vbTab & "Serial #: " & objLogItem.VolumeSerialNumber)
                            Else
                                AppendToLog(Logdir, Logfile, vbTab & vbTab & "Serial #: <New Volume: WMI Returned DBNull>")
                            End If
                            AppendToLog(Logdir, Logfile, vbCrLf & vbCrLf)
                            ' Each logical disk for this partition writes into the same slot
                            ' claimed above.
                            ReDim Preserve Attached_Disks(counter)
                            Attached_Disks(counter).DeviceID = objItem.index
                            Attached_Disks(counter).DiskName = objItem.caption
                            Attached_Disks(counter).PartitionID = objTblItem.deviceid
                            Attached_Disks(counter).DriveLetter = objLogItem.deviceid
                            ' A new or unformatted volume reports DBNull here, and the placeholder
                            ' text keeps the field a readable string.
                            If objLogItem.VolumeSerialNumber IsNot DBNull.Value Then
                                Attached_Disks(counter).PartitionSerialNumber = objLogItem.VolumeSerialNumber
                            Else
                                Attached_Disks(counter).PartitionSerialNumber = "<New Volume>"
                            End If

                            Attached_Disks(counter).DiskSerialNumber = Hex(driveSignature)
                            Attached_Disks(counter).PNPDeviceID = objItem.pnpdeviceid

                        Next            'PartitonItem

                    Next            'Partition DriveItem

                    AppendToLog(Logdir, Logfile, vbTab & vbTab & "Device evaluation complete.")

                Else
                    AppendToLog(Logdir, Logfile, vbTab & vbTab & "Skipping device as no signature found.")
                End If


            Next            'DiskItem

        Catch objException As Exception

            ' The full exception goes to the log and only the message is returned. Rows added
            ' before the failure stay in Attached_Disks.
            AppendToLog(Logdir, Logfile, vbTab & vbTab & "Error occured during drive snapshot:" & vbCrLf & objException.ToString)
            returnMsg = objException.Message

        End Try

        Return returnMsg

    End Function

    ''' <summary>
    ''' Clears both the shared array and the caller's array before the snapshot, so the caller never
    ''' sees rows from an earlier run. The inner call's message is not passed on; this overload
    ''' returns the empty string set here.
    ''' </summary>
    Public Function TakeDriveSnapshot(ByVal Logdir As String, ByVal Logfile As String, ByRef AttachedDisks() As DiskSnapshot) As String

        Dim returnMsg As String = ""
        Attached_Disks = Nothing
        AttachedDisks = Nothing
        Call Me.TakeDriveSnapshot(Logdir, Logfile)
        AttachedDisks = Attached_Disks
        Return returnMsg

    End Function


    ''' <summary>
    ''' Returns the disk index of the first row whose drive letter or disk caption equals the
    ''' argument, or "" when none matches. Callers pass a letter in the stored form, such as "E:",
    ''' or a full caption.
    ''' </summary>
    Public Function GetDMSDiskID(ByVal DriveLetter As String) As String

        Dim DiskID As String = ""

        ' Without a snapshot entry, for example after a failed snapshot, nothing can match.
        If Attached_Disks Is Nothing Then Return DiskID

        ' Starts at slot 1 because slot 0 is never filled.
        For counter As Integer = Attached_Disks.GetLowerBound(0) + 1 To Attached_Disks.GetUpperBound(0)

            Try

                ' Or evaluates both sides, and the empty handler lets a failed comparison on one
                ' row move on to the next.
                If Attached_Disks(counter).DriveLetter = DriveLetter Or Attached_Disks(counter).DiskName = DriveLetter Then

                    DiskID = Attached_Disks(counter).DeviceID
                    Exit For

                End If

            Catch objException As Exception

            End Try

        Next

        Return DiskID

    End Function

    ''' <summary>
    ''' Finds the drive on the given disk whose volume label, upper-cased, is "PHTSYS". It returns
    ''' DriveInfo.Name, which ends in a backslash, for example "E:\" for the stored "E:".
    ''' </summary>
    Public Function GetPhtSysDrive(ByVal DiskID As String) As String

        Dim DriveLetter As String = ""

        If Attached_Disks Is Nothing Then Return DriveLetter

        For counter As Integer = Attached_Disks.GetLowerBound(0) + 1 To Attached_Disks.GetUpperBound(0)

            Try

                If Attached_Disks(counter).DeviceID = DiskID Then
                    ' Rows for unpartitioned disks have an empty letter and are skipped here. Rows
                    ' holding "<NOT ASSIGNED>" fail inside DriveInfo and are passed over by the
                    ' empty handler.
                    If Attached_Disks(counter).DriveLetter > "" Then
                        Dim DriveDevice As New System.IO.DriveInfo(Attached_Disks(counter).DriveLetter)
                        ' The label is not trimmed here, so a label with trailing spaces does not
                        ' match. GetPhtDtaDrive trims before comparing.
                        If DriveDevice.VolumeLabel.ToUpper = "PHTSYS" Then
                            DriveLetter = DriveDevice.Name
                            Exit For
                        End If
                    End If
                End If

            Catch objException As Exception

            End Try

        Next

        Return DriveLetter

    End Function


    ''' <summary>
    ''' Like GetPhtSysDrive but for the "PHTDTA" label, compared after trimming. It returns the
    ''' stored letter, for example "E:" without a backslash.
    ''' </summary>
    Public Function GetPhtDtaDrive(ByVal DiskID As String) As String

        Dim DriveLetter As String = ""

        If Attached_Disks Is Nothing Then Return DriveLetter

        For counter As Integer = Attached_Disks.GetLowerBound(0) To Attached_Disks.GetUpperBound(0)

            If Attached_Disks(counter).DeviceID = DiskID Then
                Try
                    ' DriveInfo or VolumeLabel throws for placeholder letters and for drives that
                    ' are not ready. Each such failure is swallowed so the scan goes on to the
                    ' next row.
                    Dim DriveDevice As New System.IO.DriveInfo(Attached_Disks(counter).DriveLetter)
                    If DriveDevice.VolumeLabel.Trim.ToUpper = "PHTDTA" Then
                        DriveLetter = Attached_Disks(counter).DriveLetter
                        Exit For
                    End If
                Catch objException As Exception

                End Try
            End If

        Next

        Return DriveLetter

    End Function

End Class
