Option Explicit On

Namespace DataModel
Partial Public NotInheritable Class Model
    Implements IDisposable
    Implements ReferenceGeometry.IWithAppearance3D
    Implements ReferenceGeometry.IWithAppearance2D
    Implements IComparable(Of Model)

#Region "Events"
    ''' <summary>
    ''' These four events are Friend, so only code inside this assembly can attach handlers, and
    ''' outside subscribers never see them. As with any Visual Basic event, only Model itself, in
    ''' any of its partial files, can raise them with RaiseEvent.
    ''' </summary>
    Friend Event InternalNotification1 As InternalNotification1EventHandler
    Friend Event InternalNotification2 As InternalNotification2EventHandler
    Friend Event InternalNotification3 As InternalNotification3EventHandler
    Friend Event InternalNotification4 As InternalNotification4EventHandler
    ''' <summary>
    ''' Occurs when the model data is changed.
    ''' </summary>
    Public Event ModelChanged As ModelChangedEventHandler
    ''' <summary>
    ''' Occurs when a table is added to the model.
    ''' </summary>
    Public Event TableAdded As TableAddedEventHandler
    ''' <summary>
    ''' Occurs when a table is removed from the model.
    ''' </summary>
    Public Event TableRemoved As TableRemovedEventHandler
    ''' <summary>
    ''' Occurs when a table identity is added to the model.
    ''' </summary>
    Public Event TableIdentityAdded As TableIdentityAddedEventHandler
    ''' <summary>
    ''' Occurs when a table identity is removed from the model.
    ''' </summary>
    Public Event TableIdentityRemoved As TableIdentityRemovedEventHandler
    ''' <summary>
    ''' Occurs when a table classification is added to the model.
    ''' </summary>
    Public Event TableClassificationAdded As TableClassificationAddedEventHandler
#End Region

End Class
End Namespace
