' Describes a query condition that compares one or more columns with a boolean through a logical
' operator. The base class keeps the column identities and writes them into the subsection first;
' this class then adds the operator byte and the boolean. ValueType always reports Boolean,
' whichever constructor was used.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Query
''' <summary>
''' The BooleanOperation of the query.
''' </summary>
Public Class BooleanValueQueryItem
    Inherits ValueQueryItem

#Region "Constructors"
    Public Sub New( _
                    ByVal columnIdentities As IEnumerable(Of IdentityBase), _
                    ByVal [operator] As LogicalOperator, _
                    ByVal value As Boolean _
        )

        MyBase.New(columnIdentities)



        Me.Operator = [operator]
        Me.Value = value
    End Sub

    Public Sub New( _
                    ByVal columnIdentities As IEnumerable(Of IdentityBase), _
                    ByVal [operator] As LogicalOperator _
        )
        ' The column identities are still passed to the base class; only the value falls back to a
        ' default.
        MyBase.New(columnIdentities)
        Me.Operator = [operator]
        ' Without an explicit value, the condition compares against False.
        Me.Value = False
    End Sub
#End Region



#Region "Save Section"
    ''' <summary>
    ''' Order inside the subsection is column identities, then operator, then value, and a reader
    ''' must consume the fields in that order.
    ''' </summary>
    Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
        '1 byte  Query Item Type
        '1 byte  Operator
        '1 byte  bool

        Dim booleanItemSection = New StreamSectionWriter(CByte(36), section)
        'Datatypes
        MyBase.AppendColumnIdentitiesToStream(booleanItemSection)

        'the value
        booleanItemSection.WriteByte(CByte(Me.Operator))
        ' CByte above throws OverflowException if the operator's underlying value lies outside 0
        ' to 255.
        booleanItemSection.WriteBoolean(Me.Value)
        booleanItemSection.Close()
    End Sub
#End Region


    Public ReadOnly Property [Operator] As LogicalOperator

    Public ReadOnly Property Value As Boolean


    Public Overrides ReadOnly Property ValueType() As ColumnType
        Get
            Return ColumnType.Boolean
        End Get
    End Property

End Class
End Namespace
