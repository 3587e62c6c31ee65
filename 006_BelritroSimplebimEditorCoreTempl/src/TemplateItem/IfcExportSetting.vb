' Holds one IFC export switch as an enum key with a Boolean value. It is valid only when the key
' is a named member of that enum.
Namespace TemplateItem
    Public Class IfcExportSetting
        Inherits SettingsItemBase

        Public Property Key As TemplateSection.IfcExportSettings.Keys

        Public Property Value As Boolean

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return [Enum].IsDefined(GetType(TemplateSection.IfcExportSettings.Keys), Me.Key)
            End Get
        End Property



        Public Sub New(key As TemplateSection.IfcExportSettings.Keys, value As Boolean)
            Me.Key = key
            Me.Value = value
        End Sub
    End Class
End Namespace
