' The typed DataSet of the export dialog (its designer files were not shipped): the object types
' and, per object type, the numeric attributes the user chooses to export.
Namespace QuantitySet

  Partial Public Class dsEntityAttributes
    Inherits DataSet

    Public ReadOnly Property ObjectType As ObjectTypeDataTable
    Public ReadOnly Property Attribute As AttributeDataTable

    Public Sub New()
      DataSetName = "dsEntityAttributes"
      ObjectType = New ObjectTypeDataTable
      Attribute = New AttributeDataTable
      Tables.Add(ObjectType)
      Tables.Add(Attribute)
      ' Because the tables are added before this relation, it can create its constraints: each
      ' attribute row's EntityID must match an ObjectType row (an unmatched one throws on add),
      ' and deleting an object type row also deletes its attributes.
      Relations.Add("ObjectType_Attribute", ObjectType.EntityIDColumn, Attribute.EntityIDColumn)
    End Sub

    Public Class ObjectTypeDataTable
      Inherits TypedTableBase(Of ObjectTypeRow)

      Public Sub New()
        TableName = "ObjectType"
        EntityIDColumn = Columns.Add("EntityID", GetType(String))
        ' The key makes EntityID unique and non-null, so adding a second object type with the same
        ' EntityID throws.
        PrimaryKey = {EntityIDColumn}
      End Sub

      Public ReadOnly Property EntityIDColumn As DataColumn

      Public Function AddObjectTypeRow(EntityID As String) As ObjectTypeRow
        ' NewRow builds its row through NewRowFromBuilder below, which is why this cast to
        ' ObjectTypeRow succeeds.
        Dim row = DirectCast(NewRow(), ObjectTypeRow)
        row.EntityID = EntityID
        Rows.Add(row)
        Return row
      End Function

      ''' <summary>
      ''' Without this override NewRow would return a plain DataRow and the DirectCast in
      ''' AddObjectTypeRow would fail.
      ''' </summary>
      Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
        Return New ObjectTypeRow(builder)
      End Function

      Protected Overrides Function GetRowType() As Type
        Return GetType(ObjectTypeRow)
      End Function
    End Class

    Public Class AttributeDataTable
      Inherits TypedTableBase(Of AttributeRow)

      ''' <summary>
      ''' This table has no primary key, so the same AttributeID may appear more than once, even
      ''' under one object type.
      ''' </summary>
      Public Sub New()
        TableName = "Attribute"
        AttributeIDColumn = Columns.Add("AttributeID", GetType(String))
        EntityIDColumn = Columns.Add("EntityID", GetType(String))
        SelectedColumn = Columns.Add("Selected", GetType(Boolean))
        NameColumn = Columns.Add("Name", GetType(String))
      End Sub

      Public ReadOnly Property AttributeIDColumn As DataColumn
      Public ReadOnly Property EntityIDColumn As DataColumn
      Public ReadOnly Property SelectedColumn As DataColumn
      Public ReadOnly Property NameColumn As DataColumn

      Public Function AddAttributeRow(AttributeID As String, parentObjectTypeRow As ObjectTypeRow, Selected As Boolean, Name As String) As AttributeRow
        Dim row = DirectCast(NewRow(), AttributeRow)
        row.AttributeID = AttributeID
        ' Only the parent's EntityID is copied, so the foreign key accepts the row only if an
        ' ObjectType row with that EntityID is already in the dataset.
        row.EntityID = parentObjectTypeRow.EntityID
        row.Selected = Selected
        row.Name = Name
        Rows.Add(row)
        Return row
      End Function

      Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
        Return New AttributeRow(builder)
      End Function

      Protected Overrides Function GetRowType() As Type
        Return GetType(AttributeRow)
      End Function
    End Class

    Public Class ObjectTypeRow
      Inherits DataRow

      Friend Sub New(builder As DataRowBuilder)
        MyBase.New(builder)
      End Sub

      Public Property EntityID As String
        Get
          ' CStr on a DBNull cell throws, so reading EntityID from a row whose cell was never set
          ' fails rather than returning Nothing.
          Return CStr(Me("EntityID"))
        End Get
        Set(value As String)
          Me("EntityID") = value
        End Set
      End Property
    End Class

    Public Class AttributeRow
      Inherits DataRow

      Friend Sub New(builder As DataRowBuilder)
        MyBase.New(builder)
      End Sub

      Public Property AttributeID As String
        Get
          Return CStr(Me("AttributeID"))
        End Get
        Set(value As String)
          Me("AttributeID") = value
        End Set
      End Property

      Public Property EntityID As String
        Get
          Return CStr(Me("EntityID"))
        End Get
        Set(value As String)
          Me("EntityID") = value
        End Set
      End Property

      Public Property Selected As Boolean
        Get
          ' CBool on a DBNull cell throws, so Selected can only be read once it has been assigned,
          ' as AddAttributeRow always does.
          Return CBool(Me("Selected"))
        End Get
        Set(value As Boolean)
          Me("Selected") = value
        End Set
      End Property

      Public Property Name As String
        Get
          Return CStr(Me("Name"))
        End Get
        Set(value As String)
          Me("Name") = value
        End Set
      End Property
    End Class

  End Class

End Namespace
