''' <summary>
''' Holds media player settings with their defaults. Setters accept any value without range
''' checks.
''' </summary>
Public Class MediaPlayerOptions

    ''' <summary>
    ''' The three feature flags default to on, so a new instance announces the next playlist, uses
    ''' the mixer and shows visuals until a caller turns them off.
    ''' </summary>
    Private m_AnnounceNextPlaylist As Boolean = True
    Private m_EnableMixer As Boolean = True
    Private m_EnableVisuals As Boolean = True
    ''' <summary>
    ''' Voice, format 30 and rate 0 match the TTS defaults in EncodingOptions.Initialise. Keep
    ''' them in step if either changes.
    ''' </summary>
    Private m_TTSVoice As String = "Microsoft Sam"
    Private m_TTSVoiceFormat As Integer = 30
    Private m_TTSRate As Integer = 0
    ''' <summary>
    ''' The manager is shown by default because this flag starts False.
    ''' </summary>
    Private m_HideManager As Boolean = False
    ''' <summary>
    ''' The high peak colour defaults to red and the low one to yellow.
    ''' </summary>
    Private m_PeakHighColor As System.Drawing.Color = System.Drawing.Color.Red
    Private m_PeakLowColor As System.Drawing.Color = System.Drawing.Color.Yellow
    ''' <summary>
    ''' Full-screen start defaults off and is stored apart from EnableVisuals, so the class lets it
    ''' be True while visuals are disabled.
    ''' </summary>
    Private m_StartVisFullScreen As Boolean = False
    ''' <summary>
    ''' Empty by default, meaning no plugin has been chosen.
    ''' </summary>
    Private m_DefaultPlugin As String = ""
    ''' <summary>
    ''' ID3 tag use and track change popups both default on, matching the other feature flags above.
    ''' </summary>
    Private m_UseID3Tags As Boolean = True
    Private m_ShowTrackChangePopups As Boolean = True
    ''' <summary>
    ''' Default skin file name for the track change popups.
    ''' </summary>
    Private m_PopupSkin As String = "Smiley.skn"
    
    ''' <summary>
    ''' Each property here reads and writes exactly one backing field, with no side effects, so the
    ''' order of assignment never matters.
    ''' </summary>
    Public Property AnnounceNextPlaylist() As Boolean
        Get
            Return m_AnnounceNextPlaylist
        End Get
        Set(ByVal value As Boolean)
            m_AnnounceNextPlaylist = value
        End Set
    End Property

    Public Property EnableMixer() As Boolean
        Get
            Return m_EnableMixer
        End Get
        Set(ByVal value As Boolean)
            m_EnableMixer = value
        End Set
    End Property

    Public Property EnableVisuals() As Boolean
        Get
            Return m_EnableVisuals
        End Get
        Set(ByVal value As Boolean)
            m_EnableVisuals = value
        End Set
    End Property

    Public Property TTSVoice() As String
        Get
            Return m_TTSVoice
        End Get
        Set(ByVal value As String)
            ' Nothing or an empty name is stored as given, and the getter then returns it
            ' unchanged rather than falling back to the default voice.
            m_TTSVoice = value
        End Set
    End Property

    Public Property TTSVoiceFormat() As Integer
        Get
            Return m_TTSVoiceFormat
        End Get
        Set(ByVal value As Integer)
            m_TTSVoiceFormat = value
        End Set
    End Property

    Public Property TTSRate() As Integer
        Get
            Return m_TTSRate
        End Get
        Set(ByVal value As Integer)
            m_TTSRate = value
        End Set
    End Property

    Public Property HideManager() As Boolean
        Get
            Return m_HideManager
        End Get
        Set(ByVal value As Boolean)
            m_HideManager = value
        End Set
    End Property

    ''' <summary>
    ''' System.Drawing.Color is a structure, so the getter hands back a copy and a colour changes
    ''' only by assigning a new value here.
    ''' </summary>
    Public Property PeakHighColor() As System.Drawing.Color
        Get
            Return m_PeakHighColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_PeakHighColor = value
        End Set
    End Property

    Public Property PeakLowColor() As System.Drawing.Color
        Get
            Return m_PeakLowColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_PeakLowColor = value
        End Set
    End Property

    Public Property StartVisFullScreen() As Boolean
        Get
            Return m_StartVisFullScreen
        End Get
        Set(ByVal value As Boolean)
            m_StartVisFullScreen = value
        End Set
    End Property

    Public Property DefaultPlugin() As String
        Get
            Return m_DefaultPlugin
        End Get
        Set(ByVal value As String)
            ' Assigning Nothing replaces the empty default, so callers may then read Nothing
            ' rather than an empty string.
            m_DefaultPlugin = value
        End Set
    End Property

    Public Property UseID3Tags() As Boolean
        Get
            Return m_UseID3Tags
        End Get
        Set(ByVal value As Boolean)
            m_UseID3Tags = value
        End Set
    End Property

    Public Property ShowTrackChangePopups() As Boolean
        Get
            Return m_ShowTrackChangePopups
        End Get
        Set(ByVal value As Boolean)
            m_ShowTrackChangePopups = value
        End Set
    End Property

    ''' <summary>
    ''' The setter does not check that the skin file exists.
    ''' </summary>
    Public Property PopupSkin() As String
        Get
            Return m_PopupSkin
        End Get
        Set(ByVal value As String)
            m_PopupSkin = value
        End Set
    End Property

End Class
