Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    ''' <summary>
    ''' The <see cref="System.EventArgs">event data</see> for
    ''' the <see cref="RowGroup.ClassificationChanged">ClassificationChanged</see> event.
    ''' </summary>
    Public Class RowGroupClassificationChangedEventArgs : Inherits RowGroupEventArgsBase
        ''' <summary>
        ''' Only the previous classification is stored. This class keeps no field for the new one.
        ''' </summary>
        Private _OldClassification As ClassificationBase

        Friend Sub New(ByVal oldClassification As ClassificationBase, ByVal group As RowGroupBase)
            MyBase.New(group)
            _OldClassification = oldClassification
        End Sub

        ''' <summary>
        ''' The old <see cref="ClassificationBase">classification</see>.
        ''' </summary>
        Public ReadOnly Property OldClassification As ClassificationBase
            Get
                Return _OldClassification
            End Get
        End Property
    End Class

End Namespace
