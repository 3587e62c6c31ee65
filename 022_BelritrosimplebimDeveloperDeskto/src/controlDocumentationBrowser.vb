' Palette module user control that shows documentation for an identity dragged onto it. DragEnter
' accepts only DragDropWrapper data that carries an identity. DragDrop then fills the name, source
' and URL labels and points the web browser at the identity's definition reference, or at a blank
' page for non-semantic identities. The host passes the player in through SetPlayer and ends the
' module's use with Unload, which disposes the browser and drops the player reference.
Imports System.Windows.Forms
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Desktop.Players

Public Class controlDocumentationBrowser
    Implements Belritro.simplebim.Developer.Desktop.IPaletteModule

    ''' <summary>
    ''' Set by SetPlayer and cleared by Unload; no other member here reads it.
    ''' </summary>
    Private WithEvents _modelPlayer As SingleModelPlayer
    ''' <summary>
    ''' Guid.Empty means no instance id has been assigned yet; InstanceGuid replaces it on first
    ''' read.
    ''' </summary>
    Private _InstanceGuid As Guid = Guid.Empty
    ''' <summary>
    ''' Set to True only by Unload; nothing in this class reads it.
    ''' </summary>
    Private _unloaded As Boolean

    ''' <summary>
    ''' Gets the unique GUID of this ExecuteModule class type.
    ''' </summary>
    Public ReadOnly Property Guid() As System.Guid Implements IPaletteModule.Guid
        Get
            ' A constant, so every instance reports the same type id, unlike InstanceGuid.
            Return New Guid("6717C2F8-8AA0-4650-8FCD-E8A74B4F0330")
        End Get
    End Property
    Public ReadOnly Property InstanceGuid() As System.Guid Implements IPaletteModule.InstanceGuid
        Get
            ' The id is created lazily and then kept, so repeated reads on one instance return the
            ' same value, while each instance gets its own.
            If Me._InstanceGuid = Guid.Empty Then
                Me._InstanceGuid = Guid.NewGuid
            End If
            Return Me._InstanceGuid
        End Get
    End Property

    ''' <summary>
    ''' Gets the unique name of this ExecuteModule.
    ''' </summary>
    Public ReadOnly Property Name() As String Implements IPaletteModule.Name
        Get
            Return "Documentation Browser"
        End Get
    End Property

    ''' <summary>
    ''' Gets a short description of the functionality of this ExecuteModule.
    ''' </summary>
    Public ReadOnly Property Description() As String Implements IPaletteModule.Description
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Gets an icon that represents the functionality of this ExecuteModule.
    ''' </summary>
    Public ReadOnly Property Image() As System.Drawing.Bitmap Implements IPaletteModule.Image
        Get
            Return Nothing
        End Get
    End Property

#Region " visibility and enabledness "
    ''' <summary>
    ''' Gets a boolean signaling if the module should be visible.
    ''' </summary>
    Public ReadOnly Property Enabled() As Boolean Implements IPaletteModule.Enabled
        Get
            Return True
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Initializes the module with JalroNia application references.
    ''' </summary>
    Public Sub SetPlayer(ByVal modelPlayer As SingleModelPlayer) Implements IPaletteModule.SetPlayer
        _modelPlayer = modelPlayer
    End Sub
    ''' <summary>
    ''' Returns an instance of a UserControl user interface of this module.
    ''' </summary>
    Public ReadOnly Property UserControl() As System.Windows.Forms.UserControl Implements IPaletteModule.UserControl
        Get
            ' The module is itself the user control, so the host embeds this same instance.
            Return Me
        End Get
    End Property
    Public Sub Load() Implements IPaletteModule.Load
    End Sub
    Public Sub Unload() Implements IPaletteModule.Unload
        ' The browser is taken out of the control tree before it is disposed, and the field is
        ' then cleared.
        Me.Controls.Remove(Me.wbIdentity)
        Me.wbIdentity.Dispose()
        Me.wbIdentity = Nothing
        _modelPlayer = Nothing
        _unloaded = True
    End Sub

    ''' <summary>
    ''' Handles the drop on the whole control, not on the browser.
    ''' </summary>
    Private Sub wbIdentity_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles Me.DragDrop
        If e.Data.GetDataPresent(GetType(Belritro.simplebim.Developer.Desktop.DragDropWrapper)) Then
            Dim wrapper As DragDropWrapper = CType(e.Data.GetData(GetType(Belritro.simplebim.Developer.Desktop.DragDropWrapper)), DragDropWrapper)
            If wrapper.HasIdentity Then
                Dim Identity As Belritro.simplebim.Developer.Core.DataCube.Identification.IdentityBase = wrapper.Identity
                ' Only a SemanticIdentity supplies a source and a definition reference. Other
                ' identities show just their name.
                If TypeOf (Identity) Is Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity Then
                    Dim ident As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity = Identity
                    lblName.Text = ident.Name
                    lblSource.Text = ident.Source.Name
                    lblURL.Text = ident.DefinitionReference.ToString
                    wbIdentity.Url = ident.DefinitionReference
                    ident = Nothing
                Else
                    lblName.Text = Identity.Name
                    lblSource.Text = ""
                    lblURL.Text = ""
                    ' Navigating to about:blank replaces any page left from an earlier drop.
                    wbIdentity.Url = New Uri("about:blank")
                End If
            End If
        End If
    End Sub

#Region " contol events "
    ''' <summary>
    ''' Choosing Link marks the drop as allowed, which lets the DragDrop handler run. None refuses
    ''' the drop, both for foreign data and for a wrapper without an identity.
    ''' </summary>
    Private Sub wbIdentity_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles Me.DragEnter
        If e.Data.GetDataPresent(GetType(Belritro.simplebim.Developer.Desktop.DragDropWrapper)) Then
            Dim wrapper As DragDropWrapper = CType(e.Data.GetData(GetType(Belritro.simplebim.Developer.Desktop.DragDropWrapper)), DragDropWrapper)
            If wrapper.HasIdentity Then
                e.Effect = DragDropEffects.Link
            Else
                e.Effect = DragDropEffects.None
            End If
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
#End Region
End Class
