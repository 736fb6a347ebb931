<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0")> _
Friend NotInheritable Class AppSettings2
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As AppSettings2 = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New AppSettings2), AppSettings2)

    Public Shared ReadOnly Property Instance() As AppSettings2
        Get
            Return defaultInstance
        End Get
    End Property
End Class
