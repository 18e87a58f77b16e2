''' <summary>
''' The album listing report that StorageDevice.PrintPlaylists prints.
''' </summary>
Public Class AlbumListing
    Inherits CrystalDecisions.CrystalReports.Engine.ReportDocument
End Class
