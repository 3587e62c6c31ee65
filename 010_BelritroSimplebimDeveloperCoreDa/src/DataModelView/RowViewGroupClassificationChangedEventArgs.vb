' Reports a change to a row view group's classification, passing the group to the shared base and
' keeping the classification it had before.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView
    Public Class RowViewGroupClassificationChangedEventArgs
        Inherits RowViewGroupEventArgsBase

        Friend Sub New(oldClassification As ClassificationBase, group As RowViewGroup)
            MyBase.New(group)
            Me.OldClassification = oldClassification
        End Sub

        Public ReadOnly Property OldClassification As ClassificationBase

    End Class
End Namespace
