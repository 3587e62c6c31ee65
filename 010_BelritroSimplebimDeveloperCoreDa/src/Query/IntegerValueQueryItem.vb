' Represents a query condition that compares integer column values against one fixed number using
' a numeric operator. The column identities, operator and value are set in the constructor and
' never change afterwards. Serialization writes a nested section holding the base class's column
' identities, then the operator, then the value. Equality and cloning both work on the same
' operator and value pair.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query

    Public Class IntegerValueQueryItem
        Inherits ValueQueryItem

        Private ReadOnly _operator As NumericOperator
        Private ReadOnly _value As Integer

        Public Sub New(columnIdentities As IEnumerable(Of IdentityBase), [operator] As NumericOperator, value As Integer)
            MyBase.New(columnIdentities)
            Me._operator = [operator]
            Me._value = value
        End Sub

        Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
#Disable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
            ' Opens a child section inside the caller's section. This item passes the byte 38,
            ' while the logical item passes 37.
            Dim sectionWriter As New StreamSectionWriter(CByte(38), section)
            AppendColumnIdentitiesToStream(sectionWriter)
            ' The operator is narrowed to one byte and the value follows as a full 32-bit integer,
            ' so a reader must take them in this order after the identities.
            sectionWriter.WriteByte(CByte(Me._operator))
            sectionWriter.WriteInt32(Me._value)
            sectionWriter.Close()
#Enable Warning BC42025 ' Access of shared member, constant member, enum member or nested type through an instance
        End Sub

        Public ReadOnly Property [Operator] As NumericOperator
            Get
                Return Me._operator
            End Get
        End Property
        Public ReadOnly Property Value As Integer
            Get
                Return Me._value
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType As ColumnType
            Get
                Return ColumnType.Integer
            End Get
        End Property

        Friend Overrides Function EqualsInternal(other As QueryItemBase) As Boolean

            ' Any other subclass, including the logical item, yields False even when its fields
            ' hold matching numbers.
            If Not TypeOf other Is IntegerValueQueryItem Then Return False

            Dim otherInteger As IntegerValueQueryItem = DirectCast(other, IntegerValueQueryItem)
            ' Only operator and value are compared in this method. For example, two items that
            ' both hold 5 with the same operator match here whatever their columns are.
            Return Me._operator = otherInteger._operator AndAlso
                Me._value = otherInteger._value

        End Function

        Public Overrides Function Clone() As QueryItemBase
            ' The copy is rebuilt from the same identities, operator and value, so it matches the
            ' original through EqualsInternal.
            Return New IntegerValueQueryItem(Me.ColumnIdentities, Me._operator, Me._value)
        End Function

    End Class

End Namespace
