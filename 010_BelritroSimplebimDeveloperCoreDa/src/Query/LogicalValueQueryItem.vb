' Represents a query condition that tests logical column values against one fixed logical value
' using a logical operator. The column identities, operator and value are set only in the
' constructor. Serialization writes a nested section holding the base class's column identities,
' followed by the operator and the value. Equality and cloning both rely on that same operator and
' value pair.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query

    Public Class LogicalValueQueryItem
        Inherits ValueQueryItem


        Private ReadOnly _operator As LogicalOperator
        Private ReadOnly _value As LogicalType

        Public Sub New(columnIdentities As IEnumerable(Of IdentityBase), [operator] As LogicalOperator, value As LogicalType)
            MyBase.New(columnIdentities)
            Me._operator = [operator]
            Me._value = value
        End Sub

        Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
#Disable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
            ' Opens a child section inside the caller's section. This item passes the byte 37,
            ' while the integer item passes 38.
            Dim sectionWriter As New StreamSectionWriter(CByte(37), section)
            AppendColumnIdentitiesToStream(sectionWriter)
            sectionWriter.WriteByte(CByte(Me._operator))
            ' Both the operator and the value are enums written as single bytes. After the
            ' identities, this section therefore carries exactly two more bytes, and a reader must
            ' take them in that order.
            sectionWriter.WriteByte(CByte(Me._value))
            sectionWriter.Close()
#Enable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
        End Sub

        Public ReadOnly Property [Operator] As LogicalOperator
            Get
                Return Me._operator
            End Get
        End Property
        Public ReadOnly Property Value As LogicalType
            Get
                Return Me._value
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType As ColumnType
            Get
                Return ColumnType.Logical
            End Get
        End Property

        Friend Overrides Function EqualsInternal(other As QueryItemBase) As Boolean

            ' An integer item or any other subclass yields False here, even if its stored numbers
            ' happen to match.
            If Not TypeOf other Is LogicalValueQueryItem Then Return False

            Dim otherInteger As LogicalValueQueryItem = DirectCast(other, LogicalValueQueryItem)
            ' Only the operator and the value are checked in this method. Column identities play
            ' no part in this comparison.
            Return Me._operator = otherInteger._operator AndAlso
                Me._value = otherInteger._value

        End Function

        Public Overrides Function Clone() As QueryItemBase
            ' The copy is built from the same identities, operator and value, so EqualsInternal
            ' reports it equal to the original.
            Return New LogicalValueQueryItem(Me.ColumnIdentities, Me._operator, Me._value)
        End Function

    End Class

End Namespace
