' Pairs a member of IfcImportSettings.Keys with a nullable Boolean value.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection

Namespace TemplateItem

    Public Class IfcImportSetting
        Inherits SettingsItemBase

        Public Sub New(ByVal key As IfcImportSettings.Keys, value As Boolean?)
            Me.Key = key
            Me.Value = value
        End Sub

        Public Property Key As IfcImportSettings.Keys
        Public Property Value As Boolean?
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' An integer cast into the enum that matches no defined member makes this False; a
                ' Nothing value never affects validity.
                Return [Enum].IsDefined(GetType(IfcImportSettings.Keys), Key)
            End Get
        End Property

    End Class

End Namespace
