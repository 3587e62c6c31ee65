' Defines a sealed column kind for binary data. It passes its identity, parent collection and key
' value straight to ColumnBase. Its overrides make it report the Binary column type and
' single-value aggregation, and mark it as neither numeric nor reference.
Namespace DataModel.Columns
   Public NotInheritable Class BinaryColumn
      Inherits ColumnBase

      Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
          MyBase.New(identity, parent, keyValue)
      End Sub

      ''' <summary>
      ''' The display label comes from the SR resource class rather than a literal string.
      ''' </summary>
      Friend Overrides ReadOnly Property ColumnTypeAsString As String
         Get
            Return SR.SR_Binary
         End Get
      End Property

      Public Overrides ReadOnly Property ColumnType As ColumnType
         Get
            Return Columns.ColumnType.Binary
         End Get
      End Property

      Public Overrides ReadOnly Property AggregationType As AggregationType
         Get
            ' Uses Single aggregation, unlike the List aggregation returned by the list column
            ' classes in this document.
            Return DataCube.AggregationType.Single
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
