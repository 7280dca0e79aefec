Namespace My

    ''' <summary>
    ''' The user's saved settings; My.Settings.Save keeps them from one start to the next.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property LineNumbers() As Boolean
            Get
                Return CType(Me("LineNumbers"), Boolean)
            End Get
            Set(value As Boolean)
                Me("LineNumbers") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property MainWindowTop() As Double
            Get
                Return CType(Me("MainWindowTop"), Double)
            End Get
            Set(value As Double)
                Me("MainWindowTop") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property MainWindowLeft() As Double
            Get
                Return CType(Me("MainWindowLeft"), Double)
            End Get
            Set(value As Double)
                Me("MainWindowLeft") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("350")>
        Public Property MainWindowHeight() As Double
            Get
                Return CType(Me("MainWindowHeight"), Double)
            End Get
            Set(value As Double)
                Me("MainWindowHeight") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("525")>
        Public Property MainWindowWidth() As Double
            Get
                Return CType(Me("MainWindowWidth"), Double)
            End Get
            Set(value As Double)
                Me("MainWindowWidth") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Maximized")>
        Public Property MainWindowState() As Global.System.Windows.WindowState
            Get
                Return CType(Me("MainWindowState"), Global.System.Windows.WindowState)
            End Get
            Set(value As Global.System.Windows.WindowState)
                Me("MainWindowState") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property LastSourceType() As Integer
            Get
                Return CType(Me("LastSourceType"), Integer)
            End Get
            Set(value As Integer)
                Me("LastSourceType") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1")>
        Public Property SaveDefaultExt() As Integer
            Get
                Return CType(Me("SaveDefaultExt"), Integer)
            End Get
            Set(value As Integer)
                Me("SaveDefaultExt") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1")>
        Public Property LoadDefaultExt() As Integer
            Get
                Return CType(Me("LoadDefaultExt"), Integer)
            End Get
            Set(value As Integer)
                Me("LoadDefaultExt") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastSearch() As String
            Get
                Return CType(Me("LastSearch"), String)
            End Get
            Set(value As String)
                Me("LastSearch") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastAuthor() As String
            Get
                Return CType(Me("LastAuthor"), String)
            End Get
            Set(value As String)
                Me("LastAuthor") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.HS_Code_Inventory.My.MySettings
            Get
                Return Global.HS_Code_Inventory.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
