' Holds a filter condition that tests Boolean columns against a logical operator and a flag, and
' writes it into a query stream. The constructors set the column identities through the base class
' and keep the operator and flag. The stream writer, equality check and Clone each use only those
' two fields together with the inherited column list.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query

    ''' <summary>
    ''' Represents a value filter item.
    ''' </summary>
    Public Class BooleanValueQueryItem
        Inherits ValueQueryItem


        Public Sub New(ByVal columnIdentities As IEnumerable(Of IdentityBase), ByVal [operator] As Belritro.Simplebim.Developer.Core.DataCube.Query.LogicalOperator, ByVal value As Boolean)
            MyBase.New(columnIdentities)
            Me._Operator = [operator]
            Me._Value = value
        End Sub

        ''' <summary>
        ''' The flag is set to Nothing, which for a Boolean means False. Such an item therefore
        ''' writes False and compares equal to an item built with False.
        ''' </summary>
        Public Sub New(ByVal columnIdentities As IEnumerable(Of IdentityBase), ByVal [operator] As Belritro.Simplebim.Developer.Core.DataCube.Query.LogicalOperator)
            MyBase.New(columnIdentities)
            Me._Operator = [operator]
            Me._Value = Nothing
        End Sub


        ''' <summary>
        ''' Writes a sub-section tagged 36 in this order: column identities, the operator as one
        ''' byte, then the flag. Disposing the sub-section writer comes last, after every field is
        ''' written.
        ''' </summary>
        Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
            Dim subSection As StreamSectionWriter
            subSection = New StreamSectionWriter(36, section)
            Me.AppendColumnIdentitiesToStream(subSection)
            subSection.WriteByte(CByte(Me._Operator))
            subSection.WriteBoolean(Me._Value)
            subSection.Dispose()
        End Sub


        Private _Operator As Belritro.Simplebim.Developer.Core.DataCube.Query.LogicalOperator


        Public ReadOnly Property [Operator] As Belritro.Simplebim.Developer.Core.DataCube.Query.LogicalOperator
            Get
                Return Me._Operator
            End Get
        End Property


        Private _Value As Boolean


        Public ReadOnly Property Value As Boolean
            Get
                Return Me._Value
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType
            Get
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Boolean
            End Get
        End Property

        ''' <summary>
        ''' Only the operator and the flag are compared here. TypeOf also accepts subclasses of
        ''' BooleanValueQueryItem, and any other item type gives False.
        ''' </summary>
        Friend Overrides Function EqualsInternal(other As QueryItemBase) As Boolean
            If TypeOf other Is BooleanValueQueryItem Then
                Dim otherBoolean As BooleanValueQueryItem = DirectCast(other, BooleanValueQueryItem)
                Return Me._Operator = otherBoolean._Operator AndAlso Me._Value = otherBoolean._Value
            Else
                Return False
            End If
        End Function

        Public Overrides Function Clone() As QueryItemBase
            ' The new item receives the same ColumnIdentities object that this item exposes.
            Return New BooleanValueQueryItem(Me.ColumnIdentities, Me._Operator, Me._Value)
        End Function

    End Class

End Namespace
