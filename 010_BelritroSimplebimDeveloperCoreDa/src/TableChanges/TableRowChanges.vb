' Records, for a single table, which row keys were added, modified and removed, as three separate
' lists handed directly to callers.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Global.TableChanges

   Friend Class TableRowChanges

#Region "PRIVATE - Fields"

      Private _key As TableKey
      ''' <summary>
      ''' The lists are created with the object and returned by reference, so callers fill them in
      ''' place; nothing here checks for duplicates or for a key appearing in more than one list.
      ''' </summary>
      Private _addedRows As New List(Of RowKey)
      Private _modifiedRows As New List(Of RowKey)
      Private _removedRows As New List(Of RowKey)

#End Region 'PRIVATE - Fields

#Region "CONSTRUCTOR"

      Friend Sub New(ByVal key As TableKey)

         _key = key

      End Sub
#End Region 'CONSTRUCTOR

#Region "PROPERTIES"


      Friend ReadOnly Property Key As TableKey
         Get
            Return _key
         End Get
      End Property


      Friend ReadOnly Property AddedRows As List(Of RowKey)
         Get
            Return _addedRows
         End Get
      End Property

      Public ReadOnly Property ModifiedRows As List(Of RowKey)
         Get
            Return _modifiedRows
         End Get
      End Property


      Public ReadOnly Property RemovedRows As List(Of RowKey)
         Get
            Return _removedRows
         End Get
      End Property

#End Region 'PROPERTIES

   End Class
End Namespace
