' Carries the column that was added, exactly as the Friend constructor received it.
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification


Namespace DataModel
Public Class ColumnAddedEventArgs
    Inherits EventArgs

    Friend Sub New(ByVal item As ColumnBase)
        Me.myColumn = item
    End Sub

    Private myColumn As ColumnBase

    Public ReadOnly Property Column As ColumnBase
        Get
            Return Me.myColumn
        End Get
    End Property
End Class
End Namespace
