' The program's settings (My.MySettings); Frm_ExcelUtility.BuildRecordText reads dbc367, the name of the
' data table's column that its row filter looks at.
Namespace My
    <Global.System.Configuration.SettingsProvider(GetType(Global.System.Configuration.LocalFileSettingsProvider))>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("S15639")>
        Public ReadOnly Property dbc367 As String
            Get
                Return CStr(Me("dbc367"))
            End Get
        End Property
    End Class
End Namespace
