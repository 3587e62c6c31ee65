' Defines a sealed integer column holding a list of values. Construction forwards the identity,
' parent collection and key to ColumnBase. The overrides report the Integer column type with List
' aggregation and mark the column as numeric but not a reference.
Namespace DataModel.Columns

   Public NotInheritable Class IntegerListColumn
      Inherits ColumnBase

      Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
          MyBase.New(identity, parent, keyValue)
      End Sub

      ''' <summary>
      ''' The label comes from SR.SR_IntegerList.
      ''' </summary>
      Friend Overrides ReadOnly Property ColumnTypeAsString As String
         Get
            Return SR.SR_IntegerList
         End Get
      End Property

      Public Overrides ReadOnly Property ColumnType As ColumnType
         Get
            Return Columns.ColumnType.Integer
         End Get
      End Property

      Public Overrides ReadOnly Property AggregationType As AggregationType
         Get
            Return DataCube.AggregationType.List
         End Get
      End Property

      ''' <summary>
      ''' This is the only column class in this document that reports itself as numeric.
      ''' </summary>
      Public Overrides ReadOnly Property IsNumericColumn As Boolean
         Get
            Return True
         End Get
      End Property

      Public Overrides ReadOnly Property IsReferenceColumn As Boolean
         Get
            Return False
         End Get
      End Property

   End Class

End Namespace
