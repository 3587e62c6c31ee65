Imports Belritro.Simplebim.Developer.Core.DataCube.Globalization

Namespace Results

#Region " TableColumnInfo "

    ''' <summary>
    ''' Describes a column of a table.
    ''' </summary>
    Public NotInheritable Class TableColumnInfo
        Inherits TableColumnInfoBase

        ''' <summary>
        ''' Nothing means no reference yet; 0 marks a reference created from a framework column.
        ''' </summary>
        Private Property mReference As Int32?

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of <see cref="TableColumnInfo"/>.
        ''' </summary>
        Friend Sub New()
            MyBase.New
            ' No reference exists until one of the CreateReference overloads is called.
            Me.mReference = Nothing
        End Sub

        ''' <summary>
        ''' Initializes new instance of <see cref="TableColumnInfo"/>.
        ''' </summary>
        ''' <param name="tagValue">Specifies an additional information to be bound to the column.</param>
        Friend Sub New(ByVal tagValue As Object)
            MyBase.New
            Me.Tag = tagValue
            Me.mReference = Nothing
        End Sub

#End Region

#Region " Public properties "

#End Region

#Region " Internal properties "

        Friend ReadOnly Property Reference As Int32?
            Get
                Return (Me.mReference)
            End Get
        End Property

        Friend Overloads Property FrameworkColumn As Globalization.ColumnInfo

#End Region

#Region " Internal functions "

        ''' <summary>
        ''' Stores the framework column and marks the reference as 0.
        ''' </summary>
        Friend Overloads Sub CreateReference(ByVal column As Globalization.ColumnInfo)
            Me.FrameworkColumn = column
            Me.mReference = 0
            Return
        End Sub

        ''' <summary>
        ''' Overwrites any earlier reference, including the 0 set for a framework column;
        ''' FrameworkColumn keeps its previous value.
        ''' </summary>
        Friend Overloads Sub CreateReference(ByVal value As Int32)
            Me.mReference = value
            Return
        End Sub

#End Region

    End Class

#End Region

End Namespace
