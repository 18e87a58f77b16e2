' Holds the settings for one media source or destination: its drive, folder, display name, icon
' kind, MTP flag, profile, album collection and transcoding options. The constructor fills the
' encoding options with defaults through Initialise. Clone builds a second device that shares the
' same album collection and drive but gets its own copy of the encoding options. PrintPlaylists
' binds the album collection to a report and then either previews it or prints it.
Imports System.IO
Imports CalraTra.DMSManager

Public Class StorageDevice
   Public Enum MediaSource
       Source_DMS = 0
       Source_MediaDevice = 1
       Source_CD = 2
       Source_HDD = 3
       Source_Profile = 4
       Source_SynchFolder = 5
       Source_MediaFolder = 6
       Source_Radio = 7
       Source_HTTP = 8
       ''' <summary>
       ''' Values jump from 8 to 13, so casting an integer from 9 to 12 gives an unnamed member.
       ''' </summary>
       Source_ScheduledRecording = 13
       Source_ScheduledRecordingItem = 14
   End Enum

   Public Enum EncoderFormat
       Encoder_MP3
       Encoder_WMA
       Encoder_FLAC
       Encoder_Ogg
       Encoder_AAC
       Encoder_MP4
   End Enum

   Public Enum MediaDeleteType
       None
       DeleteAlways
       DeleteIfUnused
   End Enum


   ''' <summary>
   ''' A structure, so each assignment copies every field; a new instance holds zeros and Nothing
   ''' until Initialise is called.
   ''' </summary>
   Public Structure EncodingOptions
       Public CurrentEncoder As StorageDevice.EncoderFormat
       Public CurrentBitRate As Integer
       Public CurrentMhz As Integer
       Public CurrentExtension As String
       Public CurrentQuality As Integer
       Public CDRipToSynch As Boolean
       Public CreateM3uPlaylist As Boolean
       Public CreatePBX As Boolean
       Public ClearDevice As Boolean
       Public TTSVoice As String
       Public UseTTS As Boolean
       Public WriteTTSToPlaylist As Boolean
       Public TTSRate As Integer
       Public TTSFormat As Integer
       Public TTSPath As String
       Public MediaDeletionMethod As StorageDevice.MediaDeleteType
       Public DoNotTranscode As Boolean
       ''' <summary>
       ''' MediaDeletionMethod is not set here and keeps its default of zero, which is
       ''' MediaDeleteType.None.
       ''' </summary>
       Public Sub Initialise()
           CurrentEncoder = StorageDevice.EncoderFormat.Encoder_MP3
           CurrentBitRate = 128
           CurrentMhz = 44100
           CurrentExtension = "MP3"
           CDRipToSynch = False
           CreateM3uPlaylist = False
           CreatePBX = False
           ClearDevice = False
           CurrentQuality = 5
           TTSVoice = "Microsoft Sam"
           UseTTS = False
           WriteTTSToPlaylist = False
           TTSRate = 0
           TTSFormat = 30
           TTSPath = "TTS\"
           DoNotTranscode = False
       End Sub
   End Structure

   Private m_DriveInfo As DriveInfo = Nothing
   ''' <summary>
   ''' Starts as an empty collection, and the Albums setter ignores Nothing, so the property never
   ''' returns Nothing.
   ''' </summary>
   Private m_Albums As New AlbumCollection
   Private m_FolderLocation As String = ""
   Private m_DisplayName As String = ""
   Private m_DeviceIcon As Integer = 0
   Private m_IsMTPDevice As Boolean = False
   Private m_WasOpened As Boolean = False
   Private m_ActiveDMSProfile As Profile
   Private m_DeviceEncoder As StorageDevice.EncodingOptions = New StorageDevice.EncodingOptions

   ''' <summary>
   ''' Because EncodingOptions is a structure, the getter hands back a copy; to change one setting,
   ''' read it into a variable, change it there and assign it back.
   ''' </summary>
   Public Property TransCodeOptions() As EncodingOptions
       Get
           Return Me.m_DeviceEncoder
       End Get
       Set(ByVal value As EncodingOptions)
           Me.m_DeviceEncoder = value
       End Set
   End Property


   Public Property Drive() As DriveInfo
       Get
           Return m_DriveInfo
       End Get
       Set(ByVal Value As DriveInfo)
           m_DriveInfo = Value
       End Set
   End Property

   Public Property Albums() As AlbumCollection
       Get
           Return m_Albums
       End Get
       Set(ByVal Value As AlbumCollection)
           If Not Value Is Nothing Then
               m_Albums = Value
           End If
       End Set
   End Property

   Public Property SourceFolder() As String
       Get
           Return (m_FolderLocation)
       End Get
       Set(ByVal Value As String)
           m_FolderLocation = Value
       End Set
   End Property

   ''' <summary>
   ''' Each new device starts with MP3 at 128 kbps and 44100, quality 5, and TTS off.
   ''' </summary>
   Public Sub New()
       m_DeviceEncoder.Initialise()
   End Sub

   Public Property DisplayName() As String
       Get
           Return m_DisplayName
       End Get
       Set(ByVal value As String)
           Me.m_DisplayName = value
       End Set
   End Property


   ''' <summary>
   ''' The clone shares the Albums collection and DriveInfo objects, while the encoding options are
   ''' copied by value. DeviceIcon, IsMTPDevice, DriveWasOpened and DMSProfile are not carried over,
   ''' so the clone keeps Source_DMS, False, False and Nothing.
   ''' </summary>
   Public Function Clone() As StorageDevice
       Dim Device As StorageDevice = New StorageDevice()

       Device.Albums = Albums
       Device.DisplayName = DisplayName
       Device.Drive = Drive
       Device.SourceFolder = SourceFolder
       Device.TransCodeOptions = TransCodeOptions

       Return (Device)
   End Function


   ''' <summary>
   ''' Stored as an Integer and cast back to MediaSource on each read.
   ''' </summary>
   Public Property DeviceIcon As StorageDevice.MediaSource
       Get
           Return CType(Me.m_DeviceIcon, MediaSource)
       End Get
       Set(ByVal value As StorageDevice.MediaSource)
           Me.m_DeviceIcon = value
       End Set
   End Property

   Public Property IsMTPDevice As Boolean
       Get
           Return (Me.m_IsMTPDevice)
       End Get
       Set(ByVal value As Boolean)
           Me.m_IsMTPDevice = value
       End Set
   End Property

   Public Property DriveWasOpened As Boolean
       Get
           Return (Me.m_WasOpened)
       End Get
       Set(ByVal value As Boolean)
           Me.m_WasOpened = value
       End Set
   End Property

   Public Property DMSProfile As Profile
       Get
           Return (Me.m_ActiveDMSProfile)
       End Get
       Set(ByVal value As Profile)
           Me.m_ActiveDMSProfile = value
       End Set
   End Property

   Public Sub PrintPlaylists(ByVal WithPreview As Boolean)
       Dim myRpt As CrystalDecisions.CrystalReports.Engine.ReportDocument

       myRpt = New CalraTra.DMSTools.AlbumListing()
       ' The report reads its rows from this device's album collection.
       myRpt.SetDataSource(Me.Albums)
       Dim myForm As System.Windows.Forms.Form
       Dim crvr As New CrystalDecisions.Windows.Forms.CrystalReportViewer()
       myForm = New System.Windows.Forms.Form()
       myForm.Text = "Album listing"
       myForm.WindowState = FormWindowState.Maximized
       myForm.Controls.Add(crvr)
       crvr.Dock = DockStyle.Fill
       crvr.ReportSource = myRpt
       crvr.Visible = True
       ' With a preview, ShowDialog blocks until the user closes the form; otherwise the viewer
       ' prints straight away and the form is never shown.
       If (WithPreview) Then
           myForm.ShowDialog()
       Else
           crvr.PrintReport()
       End If
       ' The form with its viewer, and the report, are released once shown or printed.
       myForm.Dispose()
       myRpt.Close()
   End Sub

End Class
