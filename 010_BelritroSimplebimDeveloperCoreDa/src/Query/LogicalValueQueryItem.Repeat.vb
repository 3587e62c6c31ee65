' Represents a query condition that compares one or more columns against a logical value through a
' logical operator, and writes itself into a stream section.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace Query
    Public Class LogicalValueQueryItem
        Inherits ValueQueryItem

        Private _operator As LogicalOperator
        Private _value As LogicalType

        Public Sub New(columnIdentities As IEnumerable(Of IdentityBase), [operator] As LogicalOperator, value As LogicalType)
            MyBase.New(columnIdentities)
            _operator = [operator]
            _value = value
        End Sub

        ''' <summary>
        ''' Opens a subsection created with &amp;H25, where the integer item uses &amp;H26, then
        ''' writes the column identities; both the operator and the value go out as single bytes, so
        ''' each enum value must fit in a byte for CByte to succeed.
        ''' </summary>
        Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
            Dim subsection = New StreamSectionWriter(&H25, section)
            AppendColumnIdentitiesToStream(subsection)
            subsection.WriteByte(CByte(_operator))
            subsection.WriteByte(CByte(_value))
            subsection.Conclude()
        End Sub

        Public ReadOnly Property [Operator] As LogicalOperator
            Get
                Return _operator
            End Get
        End Property

        Public ReadOnly Property Value As LogicalType
            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' Reports ColumnType.Logical so code reading the item knows Value is a LogicalType.
        ''' </summary>
        Public Overrides ReadOnly Property ValueType As ColumnType
            Get
                Return ColumnType.Logical
            End Get
        End Property

    End Class
End Namespace
