Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query
  ''' <summary>
  ''' Represents TimeOfDay value query item
  ''' </summary>
  Public Class TimeOfDayValueQueryItem
    Inherits ValueQueryItem
    ''' <summary>
    ''' Backing field for <see cref="Operator"/>
    ''' </summary>
    Private ReadOnly _operator As TimeOfDayOperator

    ''' <summary>
    ''' Backing field for <see cref="Value"/>
    ''' </summary>
    Private ReadOnly _value As TimeOfDay

    ''' <summary>
    ''' Initializes a new instance of the <see cref="TimeOfDayValueQueryItem"/> class.
    ''' </summary>
    ''' <param name="columnIdentities"></param>
    ''' <param name="operator"></param>
    ''' <param name="value"></param>
    Public Sub New(columnIdentities As IEnumerable(Of IdentityBase), [operator] As TimeOfDayOperator, value As TimeOfDay)
      MyBase.New(columnIdentities)
      _operator = [operator]
      Me._value = value
    End Sub

    ''' <inheritdoc />
    Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
      ' Section tag 55 marks this item type; the resolved row item writes 57.
      Dim writer As New StreamSectionWriter(55, section)
      AppendColumnIdentitiesToStream(writer)
      ' The operator is stored as a single byte, so CByte throws if its underlying value is
      ' outside 0 to 255.
      writer.Write(CByte(_operator))
      ' The time of day is written as the tick count of its date form, then the time zone; a
      ' reader must take the fields in this order.
      writer.Write(_value.AsDate.Ticks)
      writer.WriteString(_value.TimeZone)
      writer.Dispose()
    End Sub

    ''' <summary>
    ''' Gets the operator used for filtering
    ''' </summary>
    Public ReadOnly Property [Operator] As TimeOfDayOperator
      Get
        Return _operator
      End Get
    End Property

    ''' <summary>
    ''' Gets the value that is compared to the cell values that
    ''' are addressed by the current query item
    ''' </summary>
    Public ReadOnly Property Value As TimeOfDay
      Get
        Return _value
      End Get
    End Property

    ''' <summary>
    ''' Gets the value type that is compared to the cell values that
    ''' are addressed by the current query item
    ''' </summary>
    Public Overrides ReadOnly Property ValueType As ColumnType
      Get
        Return ColumnType.TimeOfDay
      End Get
    End Property

    ''' <inheritdoc />
    Friend Overrides Function EqualsInternal(other As QueryItemBase) As Boolean
      If TypeOf other Is TimeOfDayValueQueryItem Then
        Dim otherItem As TimeOfDayValueQueryItem =
          CType(other, TimeOfDayValueQueryItem)

        ' Only the operator and the value are compared in this method.
        If Me._operator = otherItem._operator Then
          Return _value = otherItem._value
        End If
      End If

      Return False
    End Function

    ''' <inheritdoc />
    Public Overrides Function Clone() As QueryItemBase
      ' Passing the same fields to the constructor makes the clone equal to this item under
      ' EqualsInternal.
      Return New TimeOfDayValueQueryItem(ColumnIdentities, _operator, _value)
    End Function
  End Class
End Namespace
