' Stand-in for Windows' WMI scripting library (WbemScripting) and its "winmgmts:" moniker. WMI is
' a Windows service that isn't on this machine: the objects come from an XML file named by the
' environment variable WMI_STANDIN. Elements are named by WMI class, their attributes are the
' properties, and nesting is the association (a Win32_DiskDrive holds its Win32_DiskPartition
' elements, each of which holds its Win32_LogicalDisk elements).

''' <summary>
''' In the global namespace, so an unqualified GetObject binds here ahead of Microsoft.VisualBasic's.
''' </summary>
Public Module WmiMoniker

    Public Function GetObject(ByVal PathName As String) As Object
        If PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then
            Return New WbemScripting.SWbemServices(XDocument.Load(Environment.GetEnvironmentVariable("WMI_STANDIN")))
        End If
        Return Interaction.GetObject(PathName)
    End Function

End Module

Namespace WbemScripting

    Public Class SWbemServices

        Private ReadOnly m_Data As XDocument

        Friend Sub New(ByVal Data As XDocument)
            m_Data = Data
        End Sub

        Public Function InstancesOf(ByVal ClassName As String) As SWbemObjectSet
            Return New SWbemObjectSet(m_Data.Descendants(ClassName))
        End Function

        ''' <summary>
        ''' Answers "Select * from Class" and "ASSOCIATORS OF {Class.DeviceID='id'} WHERE AssocClass = Assoc";
        ''' the associators of an object are the elements nested in it.
        ''' </summary>
        Public Function ExecQuery(ByVal Query As String) As SWbemObjectSet
            Dim found As Match = Regex.Match(Query, "^\s*Select \* from (\w+)\s*$", RegexOptions.IgnoreCase)
            If found.Success Then Return InstancesOf(found.Groups(1).Value)
            found = Regex.Match(Query, "^\s*ASSOCIATORS OF \{(\w+)\.DeviceID='(.*)'\} WHERE AssocClass = \w+\s*$", RegexOptions.IgnoreCase)
            If Not found.Success Then Throw New ArgumentException("Query not supported: " & Query)
            Return New SWbemObjectSet(m_Data.Descendants(found.Groups(1).Value) _
                .Where(Function(source) CStr(source.Attribute("DeviceID")) = found.Groups(2).Value).Elements())
        End Function

    End Class

    Public Class SWbemObjectSet
        Implements IEnumerable

        Private ReadOnly m_Items As List(Of SWbemObject)

        Friend Sub New(ByVal Elements As IEnumerable(Of XElement))
            m_Items = Elements.Select(Function(element) New SWbemObject(element)).ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_Items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Items.GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' Any property can be read late-bound by name; a property that the data leaves out is
    ''' DBNull.Value, as WMI's null.
    ''' </summary>
    Public Class SWbemObject
        Inherits DynamicObject

        Private ReadOnly m_Element As XElement

        Friend Sub New(ByVal Element As XElement)
            m_Element = Element
        End Sub

        Private Function Value(ByVal Name As String) As Object
            Dim found As XAttribute = m_Element.Attributes().FirstOrDefault(
                Function(attribute) String.Equals(attribute.Name.LocalName, Name, StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then Return DBNull.Value
            Return found.Value
        End Function

        Public Overrides Function TryGetMember(ByVal binder As GetMemberBinder, ByRef result As Object) As Boolean
            result = Value(binder.Name)
            Return True
        End Function

        Public ReadOnly Property Signature As Object
            Get
                Return Value("Signature")
            End Get
        End Property

        Public ReadOnly Property Index As Object
            Get
                Return Value("Index")
            End Get
        End Property

        Public ReadOnly Property Caption As Object
            Get
                Return Value("Caption")
            End Get
        End Property

        Public ReadOnly Property PNPDeviceID As Object
            Get
                Return Value("PNPDeviceID")
            End Get
        End Property

        Public ReadOnly Property DeviceID As Object
            Get
                Return Value("DeviceID")
            End Get
        End Property

        Public ReadOnly Property VolumeSerialNumber As Object
            Get
                Return Value("VolumeSerialNumber")
            End Get
        End Property

    End Class

End Namespace
