Imports Belritro.simplebim.Developer.Desktop.Player
Namespace Belritro.simplebim.Developer.Desktop.Frame

Public Class progressCanvas
    Implements IPaletteModule

#Region "private Variablen"

    Private oModelTree As progressControl

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Friend, so only code in this assembly can create it.
    ''' </summary>
    Friend Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.oModelTree = New progressControl
        ' Cell 1,1 is the centre of the three-by-three table. The outer rows and columns take 50
        ' percent each and the middle ones size to the view, so the view stays centred.
        Me.tlpProgress.Controls.Add(oModelTree, 1, 1)
    End Sub

#End Region

#Region "IPaletteModule Members"

    ''' <summary>
    ''' returns the fixed guid of the module
    ''' </summary>
    Public ReadOnly Property Guid() As System.Guid Implements IPaletteModule.Guid
        Get
            Dim moduleGuid As System.Guid = New System.Guid("00000000-0000-0000-0000-000000000000")
            Return moduleGuid
        End Get
    End Property

    ''' <summary>
    ''' Readonly Name 
    ''' </summary>
    Public ReadOnly Property Name() As String Implements IPaletteModule.Name
        Get
            Return "Modelltree"
        End Get
    End Property

    ''' <summary>
    ''' returns the Comment of the modeltree
    ''' </summary>
    Public ReadOnly Property Description() As String Implements IPaletteModule.Description
        Get
            Return "Nachrichtenzentrale"
        End Get
    End Property

    ''' <summary>
    ''' Property wether the child is enabled or not
    ''' </summary>
    Public ReadOnly Property Enabled() As Boolean Implements IPaletteModule.Enabled
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns the Image of the Module
    ''' </summary>
    Public ReadOnly Property Image() As System.Drawing.Bitmap Implements IPaletteModule.Image
        Get
            ' This module provides no image.
            Return Nothing
        End Get
    End Property

    Private guidIPaletteModule As System.Guid

    ''' <summary>
    ''' returns the guid for the instance of the IpaletteModule
    ''' </summary>
    Public ReadOnly Property InstanceGuid() As System.Guid Implements IPaletteModule.InstanceGuid
        Get
            ' Created on first read and kept afterwards, so every call on the same instance
            ' returns the same value, while each new instance gets its own.
            If guidIPaletteModule = System.Guid.Empty Then guidIPaletteModule = System.Guid.NewGuid()
            Return guidIPaletteModule
        End Get
    End Property

    Public Sub Load() Implements IPaletteModule.Load
    End Sub

    Public Sub SetPlayer(player As Players.SingleModelPlayer) Implements IPaletteModule.SetPlayer
    End Sub

    ''' <summary>
    ''' Unloads the player
    ''' </summary>
    Public Sub Unload() Implements IPaletteModule.Unload
        ' The view is removed from the table before it is closed. Dispose runs last, so the
        ' instance must not be used after Unload.
        Me.tlpProgress.Controls.Remove(oModelTree)
        Me.oModelTree.Close()
        Me.oModelTree = Nothing
        Me.tlpProgress.Dispose()
        Me.Controls.Clear()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' returns the view
    ''' </summary>
    Public ReadOnly Property UserControl() As System.Windows.Forms.UserControl Implements IPaletteModule.UserControl
        Get
            Return Me
        End Get
    End Property

#End Region

End Class
End Namespace
