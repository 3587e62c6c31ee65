' Carries the column and the classification involved when a classification is added to a column.
' Only code in this assembly can call the constructor, which sets both values once; read-only
' properties expose them.
Namespace DataModel
   Public Class ColumnClassificationAddedEventArgs
      Inherits System.EventArgs

      Private _item As ColumnBase
      Private _classification As Identification.ClassificationBase

      Friend Sub New(ByVal item As ColumnBase, ByVal classification As Identification.ClassificationBase)
         _item = item
         _classification = classification
      End Sub

      ''' <summary>
      ''' Returns the ColumnBase that was passed to the constructor as item.
      ''' </summary>
      Public ReadOnly Property Table As ColumnBase
         Get
            Return Me._item
         End Get
      End Property

      Public ReadOnly Property Classification As Belritro.Simplebim.Developer.Core.DataCube.Identification.ClassificationBase
         Get
            Return Me._classification
         End Get
      End Property

   End Class

End Namespace
