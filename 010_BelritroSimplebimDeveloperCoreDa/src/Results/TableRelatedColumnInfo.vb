Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    ''' <summary>
    ''' Describes a column of a table that contains identities.
    ''' </summary>
    Public NotInheritable Class TableRelatedColumnInfo
        Inherits TableColumnInfoBase

        Private Property mColumnName As String

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of type <see cref="TableRelatedColumnInfo"/>.
        ''' </summary>
        Friend Sub New(ByVal columnId As Int32, ByVal identity As String)
            MyBase.New
            With Me
                ' The column id is set directly on the base backing field.
                ._ColumnId = columnId
                ' Only the parsed column name is kept; the raw identity string is not stored.
                .mColumnName = ItemIdentityCollection.ParseColumnName(identity)
            End With
        End Sub

#End Region

#Region " Public properties "

        ''' <summary>
        ''' Gets the name of the column.
        ''' </summary>
        Public ReadOnly Property ColumnName As String
            Get
                Return (Me.mColumnName)
            End Get
        End Property

#End Region

    End Class

End Namespace
