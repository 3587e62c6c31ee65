Namespace Query
    ''' <summary>
    ''' Base class for a query against a DataModel.
    ''' This class can only be inherited inside this solution!
    ''' </summary>
    Public MustInherit Class ModelQueryBase
        Inherits QueryBase

        ''' <summary>
        ''' Creates a new instance of the <see cref="ModelQueryBase"/> class.
        ''' </summary>
        ''' <param name="targetModel">The model the query is set against.</param>
        Friend Sub New(ByVal targetModel As DataModel.Model)
            ' The cube comes from the target model, so the query always works on that model's
            ' cube. A Nothing model fails here before anything is stored.
            MyBase.New(targetModel.Cube)
            Me._targetModel = targetModel
        End Sub

        ''' <summary>
        ''' Gets the model the query is set against.
        ''' </summary>
        Public ReadOnly Property TargetModel As DataModel.Model
            Get
                Return Me._targetModel
            End Get
        End Property
        Private _targetModel As DataModel.Model
    End Class
End Namespace
