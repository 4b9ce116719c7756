Option Strict On
Option Explicit On

' The program's user-scope settings (My.Settings), with their defaults.

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-1")>  _
        Public Property MainWindowX() As Integer
            Get
                Return CType(Me("MainWindowX"),Integer)
            End Get
            Set
                Me("MainWindowX") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-1")>  _
        Public Property MainWindowY() As Integer
            Get
                Return CType(Me("MainWindowY"),Integer)
            End Get
            Set
                Me("MainWindowY") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-1")>  _
        Public Property MainWindowWidth() As Integer
            Get
                Return CType(Me("MainWindowWidth"),Integer)
            End Get
            Set
                Me("MainWindowWidth") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-1")>  _
        Public Property MainWindowHeight() As Integer
            Get
                Return CType(Me("MainWindowHeight"),Integer)
            End Get
            Set
                Me("MainWindowHeight") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MainWindowMaximized() As Boolean
            Get
                Return CType(Me("MainWindowMaximized"),Boolean)
            End Get
            Set
                Me("MainWindowMaximized") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ToolbarVisible() As Boolean
            Get
                Return CType(Me("ToolbarVisible"),Boolean)
            End Get
            Set
                Me("ToolbarVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DB_UseHosted() As Boolean
            Get
                Return CType(Me("DB_UseHosted"),Boolean)
            End Get
            Set
                Me("DB_UseHosted") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DB_MakeReadOnly() As Boolean
            Get
                Return CType(Me("DB_MakeReadOnly"),Boolean)
            End Get
            Set
                Me("DB_MakeReadOnly") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1,1433")>  _
        Public Property DB_FullMode_Server() As String
            Get
                Return CType(Me("DB_FullMode_Server"),String)
            End Get
            Set
                Me("DB_FullMode_Server") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("EFT")>  _
        Public Property DB_FullMode_Database() As String
            Get
                Return CType(Me("DB_FullMode_Database"),String)
            End Get
            Set
                Me("DB_FullMode_Database") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("eft")>  _
        Public Property DB_FullMode_UserName() As String
            Get
                Return CType(Me("DB_FullMode_UserName"),String)
            End Get
            Set
                Me("DB_FullMode_UserName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("eft")>  _
        Public Property DB_FullMode_Password() As String
            Get
                Return CType(Me("DB_FullMode_Password"),String)
            End Get
            Set
                Me("DB_FullMode_Password") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property IncludedPMs() As String
            Get
                Return CType(Me("IncludedPMs"),String)
            End Get
            Set
                Me("IncludedPMs") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property IncludedData() As String
            Get
                Return CType(Me("IncludedData"),String)
            End Get
            Set
                Me("IncludedData") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property LastModelRunID() As Integer
            Get
                Return CType(Me("LastModelRunID"),Integer)
            End Get
            Set
                Me("LastModelRunID") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LastOpenSaveFolder() As String
            Get
                Return CType(Me("LastOpenSaveFolder"),String)
            End Get
            Set
                Me("LastOpenSaveFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property ReportsOutputFolder() As String
            Get
                Return CType(Me("ReportsOutputFolder"),String)
            End Get
            Set
                Me("ReportsOutputFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ShowReportsInXL() As Boolean
            Get
                Return CType(Me("ShowReportsInXL"),Boolean)
            End Get
            Set
                Me("ShowReportsInXL") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property AutoDeleteReports() As Boolean
            Get
                Return CType(Me("AutoDeleteReports"),Boolean)
            End Get
            Set
                Me("AutoDeleteReports") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("7")>  _
        Public Property AutoDeleteDays() As Integer
            Get
                Return CType(Me("AutoDeleteDays"),Integer)
            End Get
            Set
                Me("AutoDeleteDays") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property MaxReportsAllowed() As Integer
            Get
                Return CType(Me("MaxReportsAllowed"),Integer)
            End Get
            Set
                Me("MaxReportsAllowed") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property MaxNumViewers() As Integer
            Get
                Return CType(Me("MaxNumViewers"),Integer)
            End Get
            Set
                Me("MaxNumViewers") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Imagery")>  _
        Public Property Basemap() As String
            Get
                Return CType(Me("Basemap"),String)
            End Get
            Set
                Me("Basemap") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property BasemapCacheSize() As Integer
            Get
                Return CType(Me("BasemapCacheSize"),Integer)
            End Get
            Set
                Me("BasemapCacheSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property BasemapTransparency() As Integer
            Get
                Return CType(Me("BasemapTransparency"),Integer)
            End Get
            Set
                Me("BasemapTransparency") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property CleanCacheInterval() As Integer
            Get
                Return CType(Me("CleanCacheInterval"),Integer)
            End Get
            Set
                Me("CleanCacheInterval") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5")>  _
        Public Property AnimationSpeedLevel() As Integer
            Get
                Return CType(Me("AnimationSpeedLevel"),Integer)
            End Get
            Set
                Me("AnimationSpeedLevel") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("300")>  _
        Public Property PopupWidth() As Integer
            Get
                Return CType(Me("PopupWidth"),Integer)
            End Get
            Set
                Me("PopupWidth") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("300")>  _
        Public Property PopupHeight() As Integer
            Get
                Return CType(Me("PopupHeight"),Integer)
            End Get
            Set
                Me("PopupHeight") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("16")>  _
        Public Property ChartTitleFontSize() As Integer
            Get
                Return CType(Me("ChartTitleFontSize"),Integer)
            End Get
            Set
                Me("ChartTitleFontSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("16")>  _
        Public Property ChartAxisFontSize() As Integer
            Get
                Return CType(Me("ChartAxisFontSize"),Integer)
            End Get
            Set
                Me("ChartAxisFontSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("LimeGreen")>  _
        Public Property ColorThresholdGood() As Global.System.Drawing.Color
            Get
                Return CType(Me("ColorThresholdGood"),Global.System.Drawing.Color)
            End Get
            Set
                Me("ColorThresholdGood") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Red")>  _
        Public Property ColorThresholdBad() As Global.System.Drawing.Color
            Get
                Return CType(Me("ColorThresholdBad"),Global.System.Drawing.Color)
            End Get
            Set
                Me("ColorThresholdBad") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Yellow")>  _
        Public Property ColorThresholdWorrisome() As Global.System.Drawing.Color
            Get
                Return CType(Me("ColorThresholdWorrisome"),Global.System.Drawing.Color)
            End Get
            Set
                Me("ColorThresholdWorrisome") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Gray")>  _
        Public Property ColorPredictionNotPossible() As Global.System.Drawing.Color
            Get
                Return CType(Me("ColorPredictionNotPossible"),Global.System.Drawing.Color)
            End Get
            Set
                Me("ColorPredictionNotPossible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Cyan")>  _
        Public Property ColorNoDataAvailable() As Global.System.Drawing.Color
            Get
                Return CType(Me("ColorNoDataAvailable"),Global.System.Drawing.Color)
            End Get
            Set
                Me("ColorNoDataAvailable") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("White")>  _
        Public Property ColorIndicatorDoesNotApply() As Global.System.Drawing.Color
            Get
                Return CType(Me("ColorIndicatorDoesNotApply"),Global.System.Drawing.Color)
            End Get
            Set
                Me("ColorIndicatorDoesNotApply") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("LightSkyBlue")>  _
        Public Property ColorHeaderCellsBackground() As Global.System.Drawing.Color
            Get
                Return CType(Me("ColorHeaderCellsBackground"),Global.System.Drawing.Color)
            End Get
            Set
                Me("ColorHeaderCellsBackground") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("LemonChiffon")>  _
        Public Property ColorGridCellBackground() As Global.System.Drawing.Color
            Get
                Return CType(Me("ColorGridCellBackground"),Global.System.Drawing.Color)
            End Get
            Set
                Me("ColorGridCellBackground") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("White")>  _
        Public Property ColorGridBackground() As Global.System.Drawing.Color
            Get
                Return CType(Me("ColorGridBackground"),Global.System.Drawing.Color)
            End Get
            Set
                Me("ColorGridBackground") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://services.arcgisonline.com/ArcGIS/rest/services/")>  _
        Public ReadOnly Property BasemapServiceUrl() As String
            Get
                Return CType(Me("BasemapServiceUrl"),String)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.UserInterface.My.MySettings
            Get
                Return Global.UserInterface.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
