Namespace Global.CalraTra.DMSManager

    ''' <summary>
    ''' Reads values from an INI file, which is read anew on every call.
    ''' </summary>
    Public Class IniFile

        Private m_FileName As String

        Public Sub New(ByVal FileName As String)
            m_FileName = FileName
        End Sub

        ''' <summary>
        ''' Key's value in [Section], else Default. Section and key names ignore case, and the
        ''' value is trimmed.
        ''' </summary>
        Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal [Default] As String) As String
            Dim inSection As Boolean = False
            For Each line As String In File.ReadAllLines(m_FileName)
                line = line.Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), Section, StringComparison.OrdinalIgnoreCase)
                ElseIf inSection AndAlso line.Contains("=") Then
                    Dim parts() As String = line.Split({"="c}, 2)
                    If String.Equals(parts(0).Trim(), Key, StringComparison.OrdinalIgnoreCase) Then Return parts(1).Trim()
                End If
            Next
            Return [Default]
        End Function

    End Class

    ''' <summary>
    ''' The DMS tools: logging comes from the drive snapshot's AppendToLog.
    ''' </summary>
    Public Class DMS_CommonTools
        Inherits CyriVia.DriveSnapshot

        Public Sub New(ByVal StartupPath As String)
        End Sub

    End Class

    ''' <summary>
    ''' The albums of a storage device, by name.
    ''' </summary>
    Public Class AlbumCollection
        Inherits System.Collections.ObjectModel.Collection(Of String)
    End Class

    Public Class Profile
    End Class

End Namespace
