' Groups several layer modules behind the same ILayerModule interface so they can run as one
' layer. Add stores each child under a decreasing negative key in a sorted dictionary, and Process
' walks that dictionary in key order, passing the same model to every child. Name, description and
' image are kept in fields filled through separate setter methods, and a new group starts enabled.
Option Strict On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports System.Drawing

Namespace Layers
Public NotInheritable Class LayerGroup
    Implements ILayerModule

    ''' <summary>
    ''' Keys come from a counter that decreases on each Add, so ascending key order puts the most
    ''' recently added child first.
    ''' </summary>
    Private layers As SortedDictionary(Of Integer, ILayerModule)
    Private layerName As String
    Private layerDescription As String
    Private layerImage As Bitmap
    Private isEnabled As Boolean
    Private layerIndex As Integer

    Public Sub New()
        MyBase.New()
        layers = New SortedDictionary(Of Integer, ILayerModule)()
        isEnabled = True
    End Sub

    Public Sub Process(dataModel As Model) _
      Implements ILayerModule.Process
        ' Each child is called whatever its own Enabled value is, and an exception thrown by one
        ' child stops the children after it.
        For Each pair As KeyValuePair(Of Integer, ILayerModule) In layers
            pair.Value.Process(dataModel)
        Next
    End Sub

    Public Sub Add(layer As ILayerModule)
        ' Adding A, B and then C gives them keys -1, -2 and -3, so Process runs C, then B, then A.
        layerIndex -= 1
        layers.Add(layerIndex, layer)
    End Sub

#Region " ILayer Interface Implementation "

    Public ReadOnly Property Guid As Guid _
             Implements ILayerModule.Guid
        Get
            ' Builds a new Guid from the same constant text on every call, so every group reports
            ' an equal Guid.
            Return New Guid("00100000-0000-0000-0000-000000000000")
        End Get
    End Property

    Public ReadOnly Property Name As String _
             Implements ILayerModule.Name
        Get
            ' Returns Nothing until SetName is called; Description and Image behave the same until
            ' their setters are called.
            Return layerName
        End Get
    End Property

    Public ReadOnly Property Description As String _
             Implements ILayerModule.Description
        Get
            Return layerDescription
        End Get
    End Property

    Public ReadOnly Property Image As Bitmap _
             Implements ILayerModule.Image
        Get
            Return layerImage
        End Get
    End Property

    Public Sub SetName(name As String)
        layerName = name
    End Sub

    Public Sub SetDescription(description As String)
        layerDescription = description
    End Sub

    Public Sub SetImage(image As Bitmap)
        layerImage = image
    End Sub

    Public ReadOnly Property Enabled As Boolean _
             Implements ILayerModule.Enabled
        Get
            Return isEnabled
        End Get
    End Property

    Public Sub Enable()
        isEnabled = True
    End Sub

    Public Sub Disable()
        isEnabled = False
    End Sub

#End Region

End Class
End Namespace
