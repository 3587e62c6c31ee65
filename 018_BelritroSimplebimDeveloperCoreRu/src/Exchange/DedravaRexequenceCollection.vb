Imports System.Collections.ObjectModel

Namespace Exchange

    ''' <summary>
    '''     Collection containing one or more sequences, each forming a complete decubification (processing) pass
    ''' </summary>
    Public Class DedravaRexequenceCollection
        Inherits KeyedCollection(Of Guid, DedravaRexequence)

        Private m_Default As Guid

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        '''     Adds an item to the collection
        ''' </summary>
        ''' <param name="item">Item to add</param>
        ''' <param name="default">default specification flags the item added as the default one</param>
        ''' <returns>boolean flag, indicating if the operation was successful</returns>
        Public Overloads Function Add(item As DedravaRexequence, [default] As Boolean) As Boolean
            ' The check compares keys, so any instance whose SequenceGuid is already in the
            ' collection returns False without reaching MyBase.Add.
            If MyBase.Contains(item.SequenceGuid) Then
                Return False
            End If

            ' The first item added always becomes the default; a later item replaces it only when
            ' [default] is True.
            If Me.Count = 0 Or [default] Then
                m_Default = item.SequenceGuid
            End If

            MyBase.Add(item)

            Return True
        End Function

        ''' <summary>
        '''     Returns the default DedravaRexequence
        ''' </summary>
        ''' <returns>Returns the default DedravaRexequence object</returns>
        Public ReadOnly Property DefaultDedravaRexequence() As DedravaRexequence
            Get
                ' Throws KeyNotFoundException while the collection is empty or after the default
                ' item has been removed.
                Return MyBase.Item(m_Default)
            End Get
        End Property

        ''' <summary>
        '''     This method Returns the key for the decubifier collection given a DedravaRexequence item
        ''' </summary>
        ''' <param name="item">DedravaRexequence key item</param>
        Protected Overrides Function GetKeyForItem(item As DedravaRexequence) As Guid
            Return item.SequenceGuid
        End Function

    End Class
End Namespace
