Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core


Namespace Pending
Partial Friend Class TransparentProgressForm

    Private WithEvents _parent As Belritro.simplebim.Developer.Desktop.Frame.DockFrame
    Private WithEvents _progressManager As ProgressManager
    Private WithEvents _progressContainer As Belritro.simplebim.Developer.Desktop.Frame.progressControl

    ''' <summary>
    ''' Constructor 
    ''' </summary>
    ''' <param name="iParent">Ventana de edición del diseñador</param>
    Friend Sub New(ByVal iParent As Belritro.simplebim.Developer.Desktop.Frame.DockFrame)

        CIkejZCxD6fhAoEfHax(Me)

        ' Llamada requerida por el diseñador.
        InitializeComponent()

        ' Añada cualquier inicialización después de la llamada a InitializeComponent().
        _progressManager = Belritro.simplebim.Developer.Core.Application.Progress

        _parent = iParent

        _progressContainer = New Belritro.simplebim.Developer.Desktop.Frame.progressControl
        Me.Controls.Add(_progressContainer)
        ' The control sits at the origin so the form, sized to match it, fits it exactly.
        _progressContainer.Left = 0
        _progressContainer.Top = 0

        ' Primero configuramos la ventana para que sea transparente
        If iParent.Configuration.UseTransparentProgressDialog = False Then
            ' With transparency turned off, dropping the image and the key colour makes the form
            ' paint as a plain opaque window.
            Me.BackgroundImage = Nothing
            Me.TransparencyKey = Nothing
        Else
            _progressContainer.BackColor = Color.Transparent
        End If

        Me.Refresh()

    End Sub

    Friend Sub HideProgress()

        _progressContainer.OnShutDown()

        Me.Close()

        'limpiamos las llamadas para evitar que podamos incorporar manipuladores de eventos
        'cuando cerramos el diaogo
        _progressContainer = Nothing
        _progressManager = Nothing
        ' Clearing a WithEvents field removes its Handles subscriptions, so moving or resizing the
        ' parent no longer reaches CentrarMostrar.
        _parent = Nothing

    End Sub

    Private Sub On_ProgressManager_ShowProgressUIRequested(ByVal sender As Belritro.simplebim.Developer.Core.Progress.ProgressManager, ByVal e As System.EventArgs) Handles _progressManager.ShowProgressUIRequested

        'Desplazamos al frente la ventana de progreso
        Me.Show(_parent)
        Me.BringToFront()

        'Refrescamos la ventana
        Me.Refresh()

    End Sub

    Private Sub On_ProgressManager_HideProgressUIRequested(ByVal sender As Belritro.simplebim.Developer.Core.Progress.ProgressManager, ByVal e As System.EventArgs) Handles _progressManager.HideProgressUIRequested

        ' Unlike HideProgress, this keeps the fields and subscriptions, so the form can be shown
        ' again.
        Me.Hide()

    End Sub


    ''' <summary>
    ''' This runs on every percentage update, so each update resizes, re-centres and shows the form.
    ''' </summary>
    Private Sub On_ProgressContainer_UpdateProgressPercentage(ByVal sender As Belritro.simplebim.Developer.Desktop.Frame.progressControl, ByVal e As System.EventArgs) Handles _progressContainer.ProgressShowing

        Me.Height = _progressContainer.Height
        Me.Width = _progressContainer.Width

        ' CentrarMostrar uses Me.Width and Me.Height, so the size must be copied first. For
        ' example, a parent at Left 100 and Width 1000 with a 350-wide form gives Left = 100 + 500
        ' - 175 = 425.
        Me.CentrarMostrar()

        'Desplazamos al frente la ventana de progreso
        Me.Show(_parent)
        Me.BringToFront()

        'Refrescamos la ventana
        Me.Refresh()
    End Sub

    Private Sub Parent_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _parent.LocationChanged

        'Reposicionamos la ventana de progreso en el centro de la ventana de diseño
        Me.CentrarMostrar()

    End Sub

    Private Sub Parent_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _parent.SizeChanged

        'Reposicionamos la ventana de progreso en el centro de la ventana de diseño
        Me.CentrarMostrar()

    End Sub

    ''' <summary>
    ''' Método privados para centrar la ventana de progreso
    ''' </summary>
    Private Sub CentrarMostrar()

        'Calculamos la posición dentro del rectangulo de la ventana
        Me.Left = CInt(_parent.Left + (_parent.Width / 2) - (Me.Width / 2))
        'Calculamos la posición dentro del rectangulo de la ventana
        Me.Top = CInt(_parent.Top + (_parent.Height / 2) - (Me.Height / 2))

        'Refrescamos la ventana
        Me.Refresh()

    End Sub

End Class
End Namespace
