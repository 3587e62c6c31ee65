Imports System.Collections.ObjectModel

Namespace Exchange

    ''' <summary>
    ''' Exchange sequence which matches cubifier, layers within the cubifier
    ''' and each layer's configuration
    ''' </summary>
    Public NotInheritable Class DravaRexequence

        Inherits ExchangeSequence

        Public Sub New(sequenceGuid As Guid)
            MyBase.New(sequenceGuid)
            Layers = New GuidCollection()
            CubifierConfiguration = New ModuleConfiguration()
            _layerConfigurations = New Dictionary(Of Guid, ModuleConfiguration)()
        End Sub

        ''' <summary>
        ''' Guid of cubifier
        ''' </summary>
        Public Property CubifierGuid As Guid

        ''' <summary>
        ''' Guid of cubifier's visualisation view
        ''' </summary>
        Public Property ModelViewGuid As Guid

        ''' <summary>
        ''' Gets all layers of this cubifier
        ''' </summary>
        Public ReadOnly Property Layers As GuidCollection

        Public ReadOnly Property CubifierConfiguration As ModuleConfiguration

        ''' <summary>
        ''' Retrieves configuration for specified layer
        ''' </summary>
        ''' <param name="layerGuid">guid of layer for which configuration is being retrieved</param>
        ''' <returns>instance of module configuration or Nothing if not found</returns>
        Public Function LayerConfiguration(layerGuid As Guid) As ModuleConfiguration
            ' Only guids listed in Layers get a configuration; any other guid returns Nothing and
            ' nothing is stored for it.
            If Not Layers.Contains(layerGuid) Then Return Nothing

            ' A configuration is created empty on first request and kept, so later calls for the
            ' same layer return that same object.
            If Not _layerConfigurations.ContainsKey(layerGuid) Then
                Dim layerConfig = New ModuleConfiguration
                _layerConfigurations.Add(layerGuid, layerConfig)
            End If

            Return _layerConfigurations(layerGuid)
        End Function

        ''' <summary>
        ''' Name of RICHedit from MRU
        ''' </summary>
        Public Property MruName As String
            Get
                ' With no name set, the cubifier guid text is used, and setting Nothing or an
                ' empty string brings that fallback back.
                If Not String.IsNullOrEmpty(_mruName) Then Return _mruName
                Return CubifierGuid.ToString
            End Get
            Set(value As String)
                _mruName = value
            End Set
        End Property

        Private ReadOnly _layerConfigurations As Dictionary(Of Guid, ModuleConfiguration)

        Private _mruName As String

    End Class

    ''' <summary>
    ''' Collection of cubifier sequences
    ''' </summary>
    Public Class DravaRexequenceCollection

        Inherits KeyedCollection(Of Guid, DravaRexequence)

        Protected Overrides Function GetKeyForItem(item As DravaRexequence) As Guid
            ' Sequences are keyed by SequenceGuid, so it must not change while the sequence is in
            ' the collection.
            Return item.SequenceGuid
        End Function

        Public Overloads Function Add(item As DravaRexequence, [default] As Boolean) As Boolean
            ' The check compares keys, so any sequence whose SequenceGuid is already in the
            ' collection returns False without reaching MyBase.Add.
            If Contains(item.SequenceGuid) Then Return False
            ' The first sequence added always becomes the default, even when [default] is False;
            ' passing True replaces any earlier default.
            If Count = 0 Or [default] Then _defaultDravaRexequenceGuid = item.SequenceGuid
            MyBase.Add(item)
            Return True
        End Function

        Public Property DefaultDravaRexequence As DravaRexequence
            Get
                ' Throws when the collection is empty or the default sequence was removed.
                Return Item(_defaultDravaRexequenceGuid)
            End Get
            Set(value As DravaRexequence)
                ' Only the guid is stored, so the value need not be in the collection and Nothing
                ' throws.
                _defaultDravaRexequenceGuid = value.SequenceGuid
            End Set
        End Property


        Dim _defaultDravaRexequenceGuid As Guid

    End Class

End Namespace
