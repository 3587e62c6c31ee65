Namespace DataModel.Columns
''' <summary>Provides concrete implementation for a reference column.</summary>
''' <remarks>This class currently provides only a pure reference column type. I.e. this class is not an aggregatable class.
'''      I.e. this column type is used in categories only. IE references to a master data row.</remarks>
Public NotInheritable Class ReferenceColumn
   Inherits ColumnBase

   Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
       MyBase.New(identity, parent, keyValue)
   End Sub

   ''' <summary>Gets the type of the column as string.</summary>
   Friend Overrides ReadOnly Property ColumnTypeAsString() As String
      Get
         Return My.Resources.DataTypeReference
      End Get
   End Property

   ''' <summary>Gets the type of the column.</summary>
   Public Overrides ReadOnly Property ColumnType() As ColumnType
      Get
         Return ColumnType.Reference
      End Get
   End Property

   ''' <summary>Gets the aggregation type of this column instance. To define the way aggregation is done.</summary>
   ''' <value>The aggregation type. Not aggregationable column types return Single as aggregation type.</value>
   Public Overrides ReadOnly Property AggregationType As AggregationType
      Get
         ' Reference columns are not aggregated, so this always returns Single, as all
         ' non-aggregatable column types do.
         Return AggregationType.Single
      End Get
   End Property

   ''' <summary>Gets a value indicating whether this instance represents a numeric column.</summary>
   ''' <value><c>true</c> if instance implements <see cref="IMeasureValueColumn"/> interface; <c>false</c> otherwise.</value>
   Public Overrides ReadOnly Property IsNumericColumn() As Boolean
      Get
         ' Always False: a reference column never takes part in numeric handling, even though it
         ' is not a text column either.
         Return False
      End Get
   End Property

   ''' <summary>Gets a value indicating whether this instance represents a reference column.</summary>
   ''' <value><c>true</c> if instance implements <see cref="IReferenceColumn"/> interface; <c>false</c> otherwise.</value>
   Public Overrides ReadOnly Property IsReferenceColumn() As Boolean
      Get
         ' Always True for this type, so checks on IsReferenceColumn pick it out without testing
         ' ColumnType.
         Return True
      End Get
   End Property

End Class

End Namespace
