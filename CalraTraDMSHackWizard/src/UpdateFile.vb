''' <summary>
''' Holds the details of one release file (its name, date, version, links, install location and file
''' name) together with flags and an error text for the result of checking and upgrading it. Each
''' property reads and writes its backing field without any checks.
''' </summary>
Public Class UpdateFile

    ''' <summary>
    ''' Backing field for ReleaseName.
    ''' </summary>
    Private m_UpdateName As String
    Private m_ReleaseDate As Date
    Private m_ReleaseVersion As String
    ''' <summary>
    ''' Backing field for DownloadURL.
    ''' </summary>
    Private m_DownLoadURL As String
    ''' <summary>
    ''' Backing field for NotesURL.
    ''' </summary>
    Private m_DescriptionURL As String
    ''' <summary>
    ''' Backing field for InstallTo. BackUpFile trims this value and treats "\" as the startup
    ''' folder itself. Any other value is treated as a subfolder under the startup path.
    ''' </summary>
    Private m_InstallLocation As String
    Private m_FileName As String
    ''' <summary>
    ''' Stores the flag as set by the caller. The class does not compare CurrentVersion with
    ''' ReleaseVersion itself.
    ''' </summary>
    Private m_RequiresUpdate As Boolean
    Private m_CurrentVersion As String
    Private m_UpgradedOK As Boolean
    ''' <summary>
    ''' Only a text field. Nothing in this class sets it when UpgradedOK is False.
    ''' </summary>
    Private m_UpgradeError As String
    Private m_IsUpgradePack As Boolean
    ''' <summary>
    ''' The only field with an explicit initializer. The other fields start as Nothing, False or
    ''' Date.MinValue by default.
    ''' </summary>
    Private m_IsBetaFile As Boolean = False


    Public Property ReleaseName() As String
        Get
            Return m_UpdateName
        End Get
        Set(ByVal Value As String)
            m_UpdateName = Value
        End Set
    End Property

    Public Property ReleaseDate() As Date
        Get
            Return m_ReleaseDate
        End Get
        Set(ByVal Value As Date)
            m_ReleaseDate = Value
        End Set
    End Property

    Public Property ReleaseVersion() As String
        Get
            Return m_ReleaseVersion
        End Get
        Set(ByVal Value As String)
            m_ReleaseVersion = Value
        End Set
    End Property

    Public Property DownloadURL() As String
        Get
            Return m_DownLoadURL
        End Get
        Set(ByVal Value As String)
            m_DownLoadURL = Value
        End Set
    End Property

    ''' <summary>
    ''' NotesURL reads and writes m_DescriptionURL.
    ''' </summary>
    Public Property NotesURL() As String
        Get
            Return m_DescriptionURL
        End Get
        Set(ByVal Value As String)
            m_DescriptionURL = Value
        End Set
    End Property

    ''' <summary>
    ''' InstallTo reads and writes m_InstallLocation. Callers need to give it a value before backups
    ''' run, because BackUpFile calls Trim on it.
    ''' </summary>
    Public Property InstallTo() As String
        Get
            Return m_InstallLocation
        End Get
        Set(ByVal Value As String)
            m_InstallLocation = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal Value As String)
            m_FileName = Value
        End Set
    End Property

    Public Property RequiresUpdate() As Boolean
        Get
            Return m_RequiresUpdate
        End Get
        Set(ByVal Value As Boolean)
            m_RequiresUpdate = Value
        End Set
    End Property

    Public Property CurrentVersion() As String
        Get
            Return m_CurrentVersion
        End Get
        Set(ByVal Value As String)
            m_CurrentVersion = Value
        End Set
    End Property

    Public Property UpgradedOK() As Boolean
        Get
            Return m_UpgradedOK
        End Get
        Set(ByVal Value As Boolean)
            m_UpgradedOK = Value
        End Set
    End Property

    Public Property UpgradeError() As String
        Get
            Return m_UpgradeError
        End Get
        Set(ByVal Value As String)
            m_UpgradeError = Value
        End Set
    End Property

    Public Property IsUpgradePack() As Boolean
        Get
            Return m_IsUpgradePack
        End Get
        Set(ByVal Value As Boolean)
            m_IsUpgradePack = Value
        End Set
    End Property

    Public Property IsBetaFile() As Boolean
        Get
            Return m_IsBetaFile
        End Get
        Set(ByVal Value As Boolean)
            m_IsBetaFile = Value
        End Set
    End Property

End Class
