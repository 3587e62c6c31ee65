' Loads the ribbon model-filter icon lazily from the project resources and caches it in a shared
' field.
Imports Belritro.Simplebim.Developer.Core.DataCube

Public Class Bitmap32

#Region "ICONS"

    ' DC
    Private Shared _modelFilter As System.Drawing.Bitmap
    Public Shared ReadOnly Property ModelFilter() As System.Drawing.Bitmap
        Get
            ' The resource is read on first access only, and each later call returns the same
            ' Bitmap instance.
            If _modelFilter Is Nothing Then _modelFilter = My.Resources.RIBBON_MODEL_FILTER
            Return _modelFilter
        End Get
    End Property

#End Region

#Region "CONSTRUCTOR"
    Private Sub New()
    End Sub
#End Region


End Class
