' Keyed collection of IdentityBase items in which each item's key is its IdentityKey.
Option Explicit On
Option Infer Off
Option Strict On


Imports System.Runtime.CompilerServices

Imports Belritro.simplebim.Developer.Core.DataCube.Collections


Namespace Identification


   Public NotInheritable Class IdentityCollection
      Inherits ChainedKeyedCollection(Of IdentityKey, IdentityBase)


      Public Sub New()
         MyBase.New()
      End Sub


      ''' <summary>
      ''' The key is read from the item's current id at the moment it is requested.
      ''' </summary>
      Protected Overrides Function GetKeyForItem(ByVal item As IdentityBase) As IdentityKey
         Return item.Key
      End Function


   End Class ' IdentityCollection


End Namespace ' Belritro.simplebim.Developer.Core.DataCube.Identification
