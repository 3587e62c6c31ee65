' Represents a query condition that compares one or more columns against an integer through a
' numeric operator, and writes itself into a stream section.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace Query
    Public Class IntegerValueQueryItem
        Inherits ValueQueryItem

        Private _operator As NumericOperator
        Private _value As Integer

        Public Sub New(columnIdentities As IEnumerable(Of IdentityBase), [operator] As NumericOperator, value As Integer)
            MyBase.New(columnIdentities)
            _operator = [operator]
            _value = value
        End Sub

        ''' <summary>
        ''' Opens a subsection created with &amp;H26 inside the parent section, then writes the
        ''' column identities, the operator as one byte and the value as a 32-bit integer, and
        ''' Conclude closes it; this order fixes the layout a reader must follow.
        ''' </summary>
        Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
            Dim subsection = New StreamSectionWriter(&H26, section)
            AppendColumnIdentitiesToStream(subsection)
            subsection.WriteByte(CByte(_operator))
            subsection.WriteInt32(_value)
            subsection.Conclude()
        End Sub

        Public ReadOnly Property [Operator] As NumericOperator
            Get
                Return _operator
            End Get
        End Property

        Public ReadOnly Property Value As Integer
            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' Reports ColumnType.Integer so callers know Value is an Integer.
        ''' </summary>
        Public Overrides ReadOnly Property ValueType As ColumnType
            Get
                Return ColumnType.Integer
            End Get
        End Property
    End Class
End Namespace
