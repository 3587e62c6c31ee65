' Defines a logical column holding a list of values. Like the boolean list column, it returns List
' aggregation and is neither numeric nor reference, but it reports the Logical column type and its
' own resource label.
Namespace DataModel.Columns

   ''' <summary>
   ''' Not sealed, unlike the binary and integer list columns, so other classes can derive from it.
   ''' </summary>
   Public Class LogicalListColumn
      Inherits ColumnBase

      ''' <summary>
      ''' Passes all arguments unchanged to the ColumnBase constructor; the class adds no state of
      ''' its own.
      ''' </summary>
      Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
          MyBase.New(identity, parent, keyValue)
      End Sub

      Friend Overrides ReadOnly Property ColumnTypeAsString As String
         Get
            Return SR.SR_LogicalList
         End Get
      End Property

      Public Overrides ReadOnly Property ColumnType As ColumnType
         Get
            Return Columns.ColumnType.Logical
         End Get
      End Property

      Public Overrides ReadOnly Property AggregationType As AggregationType
         Get
            Return DataCube.AggregationType.List
         End Get
      End Property

      Public Overrides ReadOnly Property IsNumericColumn As Boolean
         Get
            Return False
         End Get
      End Property

      Public Overrides ReadOnly Property IsReferenceColumn As Boolean
         Get
            Return False
         End Get
      End Property

   End Class

End Namespace
