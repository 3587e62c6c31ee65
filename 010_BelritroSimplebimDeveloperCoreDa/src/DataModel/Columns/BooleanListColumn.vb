' Defines a column kind whose values come from a fixed list. It reports the Boolean column type
' with List aggregation. Construction just forwards to ColumnBase, and the overrides mark it as
' neither numeric nor reference.
Namespace DataModel.Columns

   ''' <summary>
   ''' Represents columns with a determined List of values that can be classified in boolean identifications
   ''' </summary>
   Public Class BooleanListColumn
      Inherits ColumnBase

      ''' <summary>
      ''' Because the constructor is Friend, only code in this assembly can create these columns.
      ''' Each column is tied to a parent TableColumnCollection and an integer key.
      ''' </summary>
      Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
          MyBase.New(identity, parent, keyValue)
      End Sub

      ''' <summary>
      ''' The label is read from SR.SR_BooleanList.
      ''' </summary>
      Friend Overrides ReadOnly Property ColumnTypeAsString As String
         Get
            Return SR.SR_BooleanList
         End Get
      End Property

      Public Overrides ReadOnly Property ColumnType As ColumnType
         Get
            Return Columns.ColumnType.Boolean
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
