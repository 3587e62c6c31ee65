' Declares a Windows Forms dialog with its component cleanup, two Infragistics data sources and
' private state fields for modules, add-ons, licensing text and the current platform.
#Region "Imports"

Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Loader
Imports Belritro.Simplebim.Developer.Desktop.Runtime
Imports Belritro.Simplebim.Developer.Desktop.Runtime.Addon
Imports Belritro.Simplebim.Developer.Desktop.Runtime.Licensing
Imports Belritro.Simplebim.Developer.Desktop.Runtime.Module
Imports Belritro.Simplebim.Developer.Desktop.Runtime.Platform
Imports Belritro.Simplebim.Developer.Desktop.Runtime.Processes

#End Region

Namespace Belritro.Simplebim.Developer.Desktop.Frame
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class AboutDialog
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only when called from Dispose(), not from a
            ' finalizer, and only if the container was ever created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form still frees its window handle and resources even
            ' if disposing a component throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods attach to these data sources through Handles clauses.
    ''' </summary>
    Friend WithEvents udsModules As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents udsAddons As Infragistics.Win.UltraWinDataSource.UltraDataSource

#Region "Fields"

    ''' <summary>
    ''' None of these fields is assigned here, so each starts at its type default: False for
    ''' Booleans, Nothing for strings and objects.
    ''' </summary>
    Private _initialized As Boolean
    Private _productCopyrightServices As String
    Private _additionalInstalledAddons As Boolean
    Private _additionalInstalledModules As Boolean
    Private _moduleLoader As ModuleLoader
    Private _additionalLoadedNetworkModules As Boolean
    Private _additionalLoadedCloudAddons As Boolean
    Private _currentPlatform As PlatformExtension
    Private _currentPlatformVersion As String

#End Region

End Class
End Namespace
