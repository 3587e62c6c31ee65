' Identifies a removed column by its table key and column key rather than by a column object, so
' handlers receive keys only. Both keys are set once through the Friend constructor.
Namespace DataModel
   Public Class ColumnRemovedEventArgs
      Inherits System.EventArgs

      Private _tableKey As Identification.TableKey
      Private _columnKey As Identification.ColumnKey

      ''' <summary>
      ''' tblKey and colKey are stored exactly as given, with no validation.
      ''' </summary>
      Friend Sub New(ByVal tblKey As Identification.TableKey, colKey As Identification.ColumnKey)
         _tableKey = tblKey
         _columnKey = colKey
      End Sub

      Public ReadOnly Property TableKey As Identification.TableKey
         Get
            Return Me._tableKey
         End Get
      End Property

      Public ReadOnly Property ColumnKey As Identification.ColumnKey
         Get
            Return Me._columnKey
         End Get
      End Property

   End Class

End Namespace
