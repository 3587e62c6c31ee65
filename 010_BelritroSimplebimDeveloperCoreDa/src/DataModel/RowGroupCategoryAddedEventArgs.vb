Namespace DataModel
''' <summary>Provides data for the RowGroupCategoryAdded events on the <see cref="Table"/> class.</summary>
Public Class RowGroupCategoryAddedEventArgs
   Inherits EventArgs

   ''' <summary>
   ''' Set once in the constructor; no setter exists.
   ''' </summary>
   Private _category As RowGroupCategory

   ''' <summary>
   ''' Friend, so only this assembly can create these arguments.
   ''' </summary>
   Friend Sub New(category As RowGroupCategory)
      _category = category
   End Sub

   ''' <summary>Gets the added <see cref="RowGroupCategory"/> instance.</summary>
   Public ReadOnly Property Category() As RowGroupCategory
      Get
         Return _category
      End Get
   End Property

End Class

End Namespace
