Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    ''' <summary>
    ''' Represents the base class for all derived result values.
    ''' </summary>
    Public MustInherit Class ResultValueBase
        Inherits ResultItemBase

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of a type <see cref="ResultValue"/>.
        ''' </summary>
        Friend Sub New()
            ' With only a Friend constructor, this public MustInherit class cannot be subclassed
            ' outside this assembly.
            MyBase.New
        End Sub

#End Region

    End Class

End Namespace
