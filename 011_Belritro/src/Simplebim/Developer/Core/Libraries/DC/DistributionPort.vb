Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

    ''' <summary>
    ''' Port assigned to an element allocated in a space.
    ''' </summary>
    Public Class DistributionPort

        Private _row As DataModel.Row

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="row">Row that contains port properties.</param>
        Public Sub New(row As DataModel.Row)
            ' The port row is kept only in this private field. The three related rows start as
            ' Nothing until a caller assigns them.
            Me._row = row
            Me.RelatedElement = Nothing
            Me.RelatedPort = Nothing
            Me.RealizingElement = Nothing
        End Sub

        Public Property RelatedElement As DataModel.Row

        Public Property RelatedPort As DataModel.Row

        Public Property RealizingElement As DataModel.Row

    End Class

End Namespace
