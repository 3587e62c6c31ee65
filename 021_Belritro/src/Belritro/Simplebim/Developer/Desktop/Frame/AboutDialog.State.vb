Imports Belritro.Simplebim.Developer.Core.Runtime

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class AboutDialog
    Inherits System.Windows.Forms.Form

#Region "Fields"

    ''' <summary>
    ''' Indicates that license terms have been accepted.
    ''' </summary>
    ''' 
    Private _licenseTermsAccepted As Boolean

    ''' <summary>
    ''' Indicates that the application is about to close.
    ''' </summary>
    ''' 
    Private _closing As Boolean

    ''' <summary>
    ''' Platform of the application.
    ''' </summary>
    ''' 
    Private _platform As PlatformExtension

    ''' <summary>
    ''' Product name of the application.
    ''' </summary>
    ''' 
    Private _productName As String

#End Region



End Class
End Namespace
