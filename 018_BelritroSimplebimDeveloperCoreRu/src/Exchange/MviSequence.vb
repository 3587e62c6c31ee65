' Defines two kinds of exchange sequence, each naming a module by Guid, and a keyed collection for
' each kind that also tracks one default member. The first kind also holds layer Guids, with a
' configuration per layer created when first asked for. Both kinds fall back to their module
' Guid's text when no MruName has been set. In each collection the first item added becomes the
' default, and a later item replaces it only when added with the default flag.
Imports System.Collections.ObjectModel

Namespace Exchange

    Public NotInheritable Class DravaRexequence
        Inherits ExchangeSequence

        Private _Cubifier As Guid
        Public Property CubifierGuid As Guid
            Get
                Return _Cubifier
            End Get
            Set(value As Guid)
                _Cubifier = value
            End Set
        End Property

        Private _ModelView As Guid
        Public Property ModelViewGuid As Guid
            Get
                Return _ModelView
            End Get
            Set(value As Guid)
                _ModelView = value
            End Set
        End Property

        Private _Layers As GuidCollection
        Public ReadOnly Property Layers As GuidCollection
            Get
                Return _Layers
            End Get
        End Property

        Private _Configuration As ModuleConfiguration
        Public ReadOnly Property CubifierConfiguration As ModuleConfiguration
            Get
                Return _Configuration
            End Get
        End Property

        Private _LayerConfiguration As Dictionary(Of Guid, ModuleConfiguration)
        ''' <summary>
        ''' Returns Nothing for any Guid not listed in Layers. For a listed Guid it creates a
        ''' ModuleConfiguration on the first request and caches it, so every later call returns that
        ''' same instance.
        ''' </summary>
        Public Function LayerConfiguration(layerGuid As Guid) As ModuleConfiguration
            If _Layers.Contains(layerGuid) Then
                If _LayerConfiguration.ContainsKey(layerGuid) Then
                    Return _LayerConfiguration.Item(layerGuid)
                Else
                    Dim newModule = New ModuleConfiguration()
                    ' The new configuration is stored before it is returned, so changes the caller
                    ' makes to it are kept for the next lookup.
                    _LayerConfiguration.Add(layerGuid, newModule)
                    Return newModule
                End If
            Else
                Return Nothing
            End If
        End Function

        Private _MruName As String
        Public Property MruName As String
            Get
                ' Both Nothing and "" fall back to the cubifier Guid's text, so setting MruName to
                ' "" restores the default display name.
                If String.IsNullOrEmpty(_MruName) Then
                    Return _Cubifier.ToString()
                Else
                    Return _MruName
                End If
            End Get
            Set(value As String)
                _MruName = value
            End Set
        End Property
    End Class

    Public Class DravaRexequenceCollection
        Inherits KeyedCollection(Of Guid, DravaRexequence)

        ''' <summary>
        ''' This is the key of the default item. It is Guid.Empty until the first two-argument Add
        ''' runs.
        ''' </summary>
        Private _Default As Guid
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The key is read once, when the item is added. If SequenceGuid changes later, the stored
        ''' key does not follow it unless ChangeItemKey is called.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(item As DravaRexequence) As Guid
            Return item.SequenceGuid
        End Function

        Public Function Add(item As DravaRexequence, [default] As Boolean) As Boolean
            ' This compares keys, so any item with an existing SequenceGuid returns False
            ' without reaching MyBase.Add.
            If Me.Contains(item.SequenceGuid) Then
                Return False
            End If
            ' For example, adding A(False), B(False) and then C(True) leaves C as the default,
            ' while adding only A(False) and B(False) leaves A.
            If Me.Count = 0 Or [default] Then
                _Default = item.SequenceGuid
            End If
            ' Items added through the base one-argument Add are stored but never become the
            ' default.
            MyBase.Add(item)
            Return True
        End Function

        Public Property DefaultDravaRexequence As DravaRexequence
            Get
                ' Item(key) throws KeyNotFoundException when _Default names no member, such as on
                ' an empty collection or after the default item is removed.
                Return Me.Item(_Default)
            End Get
            Set(value As DravaRexequence)
                ' Only the Guid is recorded here, so assigning an item that is not in the
                ' collection makes the getter throw.
                _Default = value.SequenceGuid
            End Set
        End Property

    End Class

    Public NotInheritable Class DedravaRexequence
        Inherits ExchangeSequence

        Private _Decubifier As Guid
        Public Property DecubifierGuid As Guid
            Get
                Return _Decubifier
            End Get
            Set(value As Guid)
                _Decubifier = value
            End Set
        End Property

        Private _Configuration As ModuleConfiguration
        Public ReadOnly Property DecubifierConfiguration As ModuleConfiguration
            Get
                Return _Configuration
            End Get
        End Property

        Private _MruName As String
        Public Property MruName As String
            Get
                If String.IsNullOrEmpty(_MruName) Then
                    ' As with the other sequence type, a Nothing or empty name falls back to the
                    ' decubifier Guid's text.
                    Return _Decubifier.ToString()
                Else
                    Return _MruName
                End If
            End Get
            Set(value As String)
                _MruName = value
            End Set
        End Property

    End Class

    Public Class DedravaRexequenceCollection
        Inherits KeyedCollection(Of Guid, DedravaRexequence)

        Private _Default As Guid
        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function GetKeyForItem(item As DedravaRexequence) As Guid
            Return item.SequenceGuid
        End Function

        Public Function Add(item As DedravaRexequence, [default] As Boolean) As Boolean
            If Me.Contains(item.SequenceGuid) Then
                Return False
            End If
            ' This uses the same rule as the other collection: the first item added, or any item
            ' added with the flag set, becomes the default.
            If Me.Count = 0 Or [default] Then
                _Default = item.SequenceGuid
            End If
            MyBase.Add(item)
            Return True
        End Function

        ''' <summary>
        ''' Having no setter, the default here can change only through the two-argument Add.
        ''' </summary>
        Public ReadOnly Property DefaultDedravaRexequence As DedravaRexequence
            Get
                Return Me.Item(_Default)
            End Get
        End Property

    End Class

End Namespace
