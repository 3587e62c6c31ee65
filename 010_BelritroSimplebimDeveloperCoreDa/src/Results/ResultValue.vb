Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    ''' <summary>
    ''' Defines the primitive result value used by the <see cref="Result"/>.
    ''' </summary>
    Public Class ResultValue
        Inherits ResultValueBase

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of a type <see cref="ResultValue"/>.
        ''' </summary>
        Public Sub New()
            ' Public concrete type over ResultValueBase, whose own constructor is Friend.
            MyBase.New
        End Sub

#End Region

    End Class

End Namespace
