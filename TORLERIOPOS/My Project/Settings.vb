'------------------------------------------------------------------------------
' My.Settings of TORLERIOPOS (written by hand): the connection to the database (and to the two
' official ones, Resmi and Resmi 1) and the user, language, firm, period and depot the program starts with.
'------------------------------------------------------------------------------
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' The one settings object for the whole program: Synchronized wraps a new MySettings so
        ''' that reads and writes through its indexer are serialized across threads, and Default
        ''' hands out this same wrapped instance every time.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' User-scoped, so the value can be changed at run time, and DefaultSettingValue supplies
        ''' the text used while the user's configuration holds none. frm_ana copies it into its own
        ''' connection field, and from there into KeyCode and every screen it opens.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Provider=SQLOLEDB;Data Source=localhost;Initial Catalog=TORLERIO;User ID=sa;Password=torlerio")> _
        Public Property connection() As String
            Get
                ' The indexer returns Object, and the cast gives the stored String. A set is kept
                ' in memory until Save is called on the settings object.
                Return CType(Me("connection"), String)
            End Get
            Set(value As String)
                Me("connection") = value
            End Set
        End Property

        ''' <summary>
        ''' Connection for Resmi. frm_ana hands it, with connection_resmi1, only to the screen
        ''' opened by mnuFaturaKalemleriSilinen.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Provider=SQLOLEDB;Data Source=localhost;Initial Catalog=TORLERIO_RESMI;User ID=sa;Password=torlerio")> _
        Public Property connection_resmi() As String
            Get
                Return CType(Me("connection_resmi"), String)
            End Get
            Set(value As String)
                Me("connection_resmi") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("Provider=SQLOLEDB;Data Source=localhost;Initial Catalog=TORLERIO_RESMI1;User ID=sa;Password=torlerio")> _
        Public Property connection_resmi1() As String
            Get
                Return CType(Me("connection_resmi1"), String)
            End Get
            Set(value As String)
                Me("connection_resmi1") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("ADMIN")> _
        Public Property kullanici() As String
            Get
                Return CType(Me("kullanici"), String)
            End Get
            Set(value As String)
                Me("kullanici") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("TR")> _
        Public Property sDil() As String
            Get
                Return CType(Me("sDil"), String)
            End Get
            Set(value As String)
                Me("sDil") = value
            End Set
        End Property

        ''' <summary>
        ''' The settings framework converts the default text "1" to Integer, so firmano starts as 1,
        ''' and donemno below works the same way.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public Property firmano() As Integer
            Get
                Return CType(Me("firmano"), Integer)
            End Get
            Set(value As Integer)
                Me("firmano") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public Property donemno() As Integer
            Get
                Return CType(Me("donemno"), Integer)
            End Get
            Set(value As Integer)
                Me("donemno") = value
            End Set
        End Property

        ''' <summary>
        ''' Read by frm_ana's constructor into KeyCode.sDepo, just as sDil is read into
        ''' KeyCode.sDil.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("D1")> _
        Public Property sDepo() As String
            Get
                Return CType(Me("sDepo"), String)
            End Get
            Set(value As String)
                Me("sDepo") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    ''' <summary>
    ''' HideModuleName lets the property be written as My.Settings. It returns the shared
    ''' MySettings.Default instance, so every caller reads and writes the same values.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.TORLERIO_POS.My.MySettings
            Get
                Return Global.TORLERIO_POS.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
