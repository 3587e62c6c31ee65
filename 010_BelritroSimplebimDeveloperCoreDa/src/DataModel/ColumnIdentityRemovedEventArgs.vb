' Pairs a column with the identity removed from it, for handlers of that event. The Friend
' constructor sets both values once, and no member changes them later.
Namespace DataModel
   Public Class ColumnIdentityRemovedEventArgs
      Inherits System.EventArgs

      Private _item As ColumnBase
      Private _identity As Identification.IdentityBase

      Friend Sub New(ByVal item As ColumnBase, ByVal identity As Identification.IdentityBase)
         _item = item
         _identity = identity
      End Sub

      ''' <summary>
      ''' Returns the ColumnBase that was passed to the constructor as item.
      ''' </summary>
      Public ReadOnly Property Table As ColumnBase
         Get
            Return Me._item
         End Get
      End Property

      Public ReadOnly Property Identity As Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase
         Get
            Return Me._identity
         End Get
      End Property

   End Class

End Namespace
