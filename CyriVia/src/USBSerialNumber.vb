''' <summary>
''' Reads a disk's serial number through WMI's Win32_DiskDrive.
''' </summary>
Public Class USBSerialNumber

    ''' <summary>
    ''' The trimmed SerialNumber of the disk whose Index matches, or "" when there is none.
    ''' </summary>
    Public Function getDiskSerialNo(ByVal DiskIndex As Integer) As String

        Dim disk As Object
        For Each disk In GetObject("winmgmts:{impersonationLevel=impersonate}").ExecQuery("Select * from Win32_DiskDrive")
            If disk.Index = DiskIndex AndAlso disk.SerialNumber IsNot DBNull.Value Then Return Trim(disk.SerialNumber)
        Next
        Return ""

    End Function

End Class
