' Declares ten events inside the partial Model class, each typed by its own handler delegate, so
' code elsewhere in the assembly can subscribe while Model code raises them.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel
    Partial Public NotInheritable Class Model
        Implements IDisposable
        Implements IWithAppearance3D, IWithAppearance2D
        Implements IComparable(Of Model)

        ''' <summary>
        ''' Friend limits subscribing to this assembly, and RaiseEvent for these events can only be
        ''' called from within Model.
        ''' </summary>
        Friend Event Notification1 As Notification1EventHandler

        Friend Event Notification2 As Notification2EventHandler

        Friend Event Notification3 As Notification3EventHandler

        Friend Event Notification4 As Notification4EventHandler

        Friend Event Notification5 As Notification5EventHandler

        Friend Event Notification6 As Notification6EventHandler

        Friend Event Notification7 As Notification7EventHandler

        Friend Event Notification8 As Notification8EventHandler

        Friend Event Notification9 As Notification9EventHandler

        Friend Event Notification10 As Notification10EventHandler
    End Class
End Namespace
