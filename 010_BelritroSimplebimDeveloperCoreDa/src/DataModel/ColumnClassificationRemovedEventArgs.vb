' Carries the column and the classification involved when a classification is removed from a
' column. Both values are fixed at construction, and only code inside this assembly can construct
' it.
Namespace DataModel
   Public Class ColumnClassificationRemovedEventArgs
      Inherits System.EventArgs

      Private _table As ColumnBase
      Private _classification As Identification.ClassificationBase

      Friend Sub New(ByVal item As ColumnBase, ByVal classification As Identification.ClassificationBase)
         _table = item
         _classification = classification
      End Sub

      ''' <summary>
      ''' Yields the ColumnBase passed to the constructor, which is held in the _table field.
      ''' </summary>
      Public ReadOnly Property Table As ColumnBase
         Get
            Return Me._table
         End Get
      End Property

      Public ReadOnly Property Classification As Belritro.Simplebim.Developer.Core.DataCube.Identification.ClassificationBase
         Get
            Return Me._classification
         End Get
      End Property

   End Class

End Namespace
