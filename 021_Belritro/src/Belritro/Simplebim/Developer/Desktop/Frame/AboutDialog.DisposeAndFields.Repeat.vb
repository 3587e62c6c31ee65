' Releases the dialog's designer-created components when it is disposed, and declares column-key
' constants and per-instance state fields for the dialog.
Namespace Belritro.simplebim.Developer.Desktop.Frame
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class AboutDialog
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is still disposed even if disposing the
        ' components throws.
        Try
            ' Components are released only on an explicit Dispose call, where disposing is True,
            ' not from the finalizer path, and only if a container exists.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.

#Region "Members"
    ''' <summary>
    ''' Column keys are fixed uppercase strings, so any lookup must use exactly these values.
    ''' </summary>
    Private Const clmnName As String = "NAME"
    Private Const clmnVersion As String = "VERSION"
    Private Const clmnPath As String = "PATH"
    Private Const clmnAssemblyName As String = "ASSEMBLY_NAME"
    Private Const clmnType As String = "TYPE"
    Private Const clmnTypeName As String = "TYPENAME"
    Private Const clmnAuthor As String = "AUTHOR"
    Private mblnIsModal As Boolean
    Private mstrCopyString As String
    Private mblnLicenseReleased As Boolean
    Private mblnHasLicenses As Boolean
    Private mobjModuleLoader As Loader.ModuleLoader
    Private mblnFormLoadingDone As Boolean
    Private mblnLargeAddressAware As Boolean
    Private mobjPlatformInfo As PlatformExtension
#End Region

End Class
End Namespace
