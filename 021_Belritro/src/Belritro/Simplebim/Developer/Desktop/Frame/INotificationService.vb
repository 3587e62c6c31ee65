Namespace Belritro.Simplebim.Developer.Desktop.Frame
''' <summary>
''' The type of DockFrame's notification service field (DockFrame.vb). No file calls a member of it
''' or assigns the field, so it declares none; the first commit does not hold it.
''' </summary>
Friend Interface INotificationService
End Interface
End Namespace
