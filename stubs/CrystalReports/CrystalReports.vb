' Stand-in for the Crystal Reports runtime (CrystalDecisions), a Windows-only report renderer that
' no registry serves. A report is its data source; the viewer shows one line of text per row of
' that data source, and printing writes those lines to standard output, as this machine has no
' printer.

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument

        Public ReadOnly Property DataSource As IEnumerable

        Public Sub SetDataSource(ByVal Value As IEnumerable)
            _DataSource = Value
        End Sub

        ' Releases the report, which here is its data source.
        Public Sub Close()
            _DataSource = Nothing
        End Sub

    End Class

End Namespace

Namespace CrystalDecisions.Windows.Forms

    Public Class CrystalReportViewer
        Inherits System.Windows.Forms.ListBox

        Private m_ReportSource As Object

        Public Property ReportSource As Object
            Get
                Return m_ReportSource
            End Get
            Set(ByVal Value As Object)
                m_ReportSource = Value
                Items.Clear()
                For Each row As Object In DirectCast(Value, CrystalDecisions.CrystalReports.Engine.ReportDocument).DataSource
                    Items.Add(row.ToString())
                Next
            End Set
        End Property

        Public Sub PrintReport()
            For Each line As String In Items
                Console.WriteLine(line)
            Next
        End Sub

    End Class

End Namespace
