' Keeps Model objects in a collection that can be read both by position and by each model's Key,
' which the base keyed collection gets from GetKeyForItem.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel

Namespace DataModel

    Public Class ModelCollection
        Inherits KeyedCollection(Of Identification.ModelKey, Model)

#Region " CONSTRUCTOR "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Adds the seed items one at a time through Add, so two models with the same Key make the
        ''' constructor throw partway through.
        ''' </summary>
        Public Sub New(ByVal seed As IEnumerable(Of Model))

            For Each item In seed
                Add(item)
            Next item

        End Sub

#End Region ' CONSTRUCTOR

#Region " METHODS "

        Protected Overrides Function GetKeyForItem(ByVal item As Model) As Identification.ModelKey
            Return item.Key
        End Function

#End Region ' METHODS

    End Class

End Namespace
