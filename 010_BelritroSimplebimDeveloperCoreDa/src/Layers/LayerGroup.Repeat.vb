Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Layers

    ''' <summary> A group of layers. </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class LayerGroup
        Implements ILayerModule

#Region "Constructor"

        ''' <summary> Creates a new instance of this object type </summary>
        ''' <remarks></remarks>
        Public Sub New()
            MyBase.New()
            ' Entries are sorted by sequence number, which fixes the order in which Process runs
            ' the layers.
            Layers = New SortedDictionary(Of Integer, ILayerModule)
            ' A new group starts enabled.
            _Enabled = True
        End Sub

#End Region

#Region "Fields - Private"

        Private Layers As SortedDictionary(Of Integer, ILayerModule)
        Private _Name As String
        Private _Description As String
        Private _Image As Bitmap
        Private _Enabled As Boolean

        ''' <summary>
        ''' This starts at 0 and only ever decreases, so the first layer added gets -1.
        ''' </summary>
        Private Sequence As Integer

#End Region

#Region "Methods - Public; ILayer Implementation"

        ''' <summary> Processes all layers of this group. </summary>
        ''' <param name="dataModel">    The starting model of this layer. </param>
        ''' <remarks>
        ''' The layers are processed in the order of their sequence number.
        ''' </remarks>
        Public Sub Process(ByVal dataModel As Belritro.simplebim.Developer.Core.DataCube.DataModel.Model) Implements ILayerModule.Process
            ' Keys run ascending, so the layer added last runs first. Adding A, B and C gives keys
            ' -1, -2 and -3, and the run order C, B, A. No layer may be added to this group while
            ' it is processing, because changing a SortedDictionary during enumeration throws.
            For Each item In Layers
                item.Value.Process(dataModel)
            Next
        End Sub

        ''' <summary> Adds a new layer to this group. </summary>
        ''' <param name="layer">    The new layer. </param>
        ''' <remarks>
        ''' Each new layer gets a lower sequence number than the layers added before it.
        ''' </remarks>
        Public Sub Add(ByVal layer As ILayerModule)
            ' Decrementing before Add keeps every key unique within the group, so Add never meets
            ' a duplicate key.
            Me.Sequence -= 1
            ' The same layer instance added twice gets two keys and runs twice.
            Layers.Add(Sequence, layer)
        End Sub

#End Region

#Region "Properties - Public; ILayer Implementation"

        ''' <summary> Gets the global unique identifier of this layer </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Guid() As System.Guid Implements ILayerModule.Guid
            Get
                ' Every group returns this same Guid, so it does not distinguish one group from
                ' another.
                Return New System.Guid("00000000-0000-0000-0000-000000000000")
            End Get
        End Property

        ''' <summary> Gets the name of this layer </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Name() As String Implements ILayerModule.Name
            Get
                ' This is Nothing until SetName is called.
                Return _Name
            End Get
        End Property

        ''' <summary> Gets the description of this layer </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Description() As String Implements ILayerModule.Description
            Get
                Return _Description
            End Get
        End Property

        ''' <summary> Gets the image of this layer </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Image() As Bitmap Implements ILayerModule.Image
            Get
                Return _Image
            End Get
        End Property

        ''' <summary> Sets the name of this layer </summary>
        ''' <remarks></remarks>
        Public Sub SetName(name As String) Implements ILayerModule.SetName
            Me._Name = name
        End Sub

        ''' <summary> Sets the description of this layer </summary>
        ''' <remarks></remarks>
        Public Sub SetDescription(description As String) Implements ILayerModule.SetDescription
            Me._Description = description
        End Sub

        ''' <summary> Sets the image of this layer </summary>
        ''' <remarks></remarks>
        Public Sub SetImage(image As Bitmap) Implements ILayerModule.SetImage
            ' The bitmap reference is kept as given, and this group neither copies nor disposes
            ' it.
            Me._Image = image
        End Sub

        ''' <summary> Gets the enabled state of this layer </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Enabled() As Boolean Implements ILayerModule.Enabled
            Get
                Return _Enabled
            End Get
        End Property

        ''' <summary> Enables processing of this layer </summary>
        ''' <remarks></remarks>
        Public Sub Enable() Implements ILayerModule.Enable
            Me._Enabled = True
        End Sub

        ''' <summary> Disables processing for this layer </summary>
        ''' <remarks></remarks>
        Public Sub Disable() Implements ILayerModule.Disable
            Me._Enabled = False
        End Sub

#End Region

    End Class

End Namespace
