' Hosts a progressControl inside a table layout cell and exposes fixed palette-module identity
' values. The constructor creates the progress control and places it in the layout. Load and
' SetPlayer do nothing, so the canvas ignores any player it is given. Unload tears down the
' control and the layout and disposes the canvas itself, so an instance cannot be reused after
' Unload.
Imports Belritro.Simplebim.Developer.Desktop.Players

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Public Class progressCanvas
    Implements IPaletteModule

    Private _instanceGuid As Guid

    Private _progressControl As progressControl

    Friend Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _progressControl = New progressControl()
        ' Places the control in column 1, row 1 of the designer-made table layout; Unload removes
        ' it from the same table.
        Me.tlpProgress.Controls.Add(_progressControl, 1, 1)
    End Sub

    Public Shadows ReadOnly Property Guid As Guid Implements IPaletteModule.Guid
        Get
            ' A fixed GUID, identical for every instance, unlike InstanceGuid.
            Return New Guid("{456DD542-B9A7-4852-8AC2-346000969AD6}")
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IPaletteModule.Name
        Get
            Return "progressCanvas"
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IPaletteModule.Description
        Get
            Return "progressCanvas"
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements IPaletteModule.Enabled
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Image As Bitmap Implements IPaletteModule.Image
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property InstanceGuid As Guid Implements IPaletteModule.InstanceGuid
        Get
            ' Assigns a random GUID on the first read and returns that same value for the life of
            ' this object.
            If _instanceGuid = Guid.Empty Then
                _instanceGuid = Guid.NewGuid
            End If
            Return _instanceGuid
        End Get
    End Property

    Public Sub Load() Implements IPaletteModule.Load
    End Sub

    Public Sub SetPlayer(player As SingleModelPlayer) Implements IPaletteModule.SetPlayer
    End Sub

    Public Sub Unload() Implements IPaletteModule.Unload
        ' Takes the control out of the layout before shutting it down and clearing the field.
        ' Me.Dispose runs last, after the child controls are gone.
        Me.tlpProgress.Controls.Remove(_progressControl)
        _progressControl.OnShutDown()
        _progressControl = Nothing
        Me.tlpProgress.Dispose()
        Me.Controls.Clear()
        Me.Dispose()
    End Sub

    Public ReadOnly Property UserControl As UserControl Implements IPaletteModule.UserControl
        Get
            Return Me
        End Get
    End Property

End Class
End Namespace
