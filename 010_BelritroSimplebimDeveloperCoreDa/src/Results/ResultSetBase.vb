Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    ''' <summary>
    ''' Contains the result values.
    ''' </summary>
    Public MustInherit Class ResultSetBase(Of TResultValue As ResultValueBase)
        Inherits ResultItemBase

        ''' <summary>
        ''' Assigned in the constructor and never replaced here, so Count, Values and Current never
        ''' see Nothing.
        ''' </summary>
        Private mResults As IndexedCollectionBase(Of TResultValue)

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of a type <see cref="ResultSetBase(Of TResultValue)"/>.
        ''' </summary>
        Friend Sub New()
            MyBase.New
            ' Created before any Add, so a new set reports Count 0.
            Me.mResults = New IndexedCollectionBase(Of TResultValue)
        End Sub

#End Region

#Region " Public properties "

        ''' <summary>
        ''' Gets the number of <typeparamref name="TResultValue"/> that defines the `ResultSet`.
        ''' </summary>
        Public ReadOnly Property Count As Int32
            Get
                Return (Me.mResults.Count)
            End Get
        End Property

        ''' <summary>
        ''' Gets the <typeparamref name="TResultValue"/> objects that defines the `ResultSet`.
        ''' </summary>
        Public ReadOnly Property Values As IReadOnlyCollection(Of TResultValue)
            Get
                ' Returns the live collection, not a copy, so values added later show up through
                ' this reference.
                Return (Me.mResults)
            End Get
        End Property

#End Region

#Region " Internal properties "

        ''' <summary>
        ''' Gets the current <typeparamref name="TResultValue"/> object in the <c>ResultSet</c>.
        ''' </summary>
        Friend Shadows ReadOnly Property Current As TResultValue
            Get
                ' Follows the collection's current position and may be Nothing; BuildValue in
                ' TableValueCellInfo checks for that.
                Return (Me.mResults.Current)
            End Get
        End Property

#End Region

#Region " Internal functions "

        ''' <summary>
        ''' Friend, so only this assembly can add values.
        ''' </summary>
        Friend Sub Add(ByVal result As TResultValue)
            Call Me.mResults.Add(result)
            Return
        End Sub

#End Region

    End Class

End Namespace
