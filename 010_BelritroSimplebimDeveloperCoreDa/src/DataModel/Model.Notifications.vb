' The handler types of the Friend NotificationN / InternalNotificationN events that Model.NotificationEvents.vb, Model.TableEvents.vb and
' Model.InternalNotificationEvents.vb declare and nothing defines: written from those declarations, in the shape of the model's other
' plain events (sender, EventArgs).
Namespace DataModel
    Partial Public NotInheritable Class Model
        ''' <summary>
        ''' Because sender is typed as Model rather than Object, handlers receive the raising model
        ''' without a cast. Friend access limits these types to the assembly, the same scope as the
        ''' events that use them.
        ''' </summary>
        Friend Delegate Sub Notification1EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub Notification2EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub Notification3EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub Notification4EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub Notification5EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub Notification6EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub Notification7EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub Notification8EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub Notification9EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub Notification10EventHandler(sender As Model, e As EventArgs)
        ''' <summary>
        ''' These share the exact signature of the NotificationN handlers but are separate delegate
        ''' types, so a delegate instance of one type cannot be assigned to an event of another
        ''' without creating a new delegate.
        ''' </summary>
        Friend Delegate Sub InternalNotification1EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub InternalNotification2EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub InternalNotification3EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub InternalNotification4EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub InternalNotification5EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub InternalNotification6EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub InternalNotification7EventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub InternalNotification8EventHandler(sender As Model, e As EventArgs)
    End Class
End Namespace
