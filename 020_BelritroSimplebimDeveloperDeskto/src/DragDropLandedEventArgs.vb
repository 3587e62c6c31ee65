' Event data for a drop: the dragged item's Guid, its content kind and the palette module it
' landed on, plus checks that match that target against another module.
Imports JalroNia.Core.Application.UI
Imports JalroNia.Desktop.Common

Public Class DragDropLandedEventArgs
    Inherits EventArgs

    Public Sub New(ByVal guid As Guid, content As DragDropContentType, target As IPaletteModule)
        Me.Guid = guid
        Me.Content = content
        Me.Target = target
    End Sub
    Public ReadOnly Property Guid As Guid
    Public ReadOnly Property Content As DragDropContentType
    Public ReadOnly Property Target As IPaletteModule
    ''' <summary>
    ''' As the default indexer, args(m) compares InstanceGuid values, so it is True only for the
    ''' same module instance.
    ''' </summary>
    Default Public ReadOnly Property TargetEquals(ByVal other As IPaletteModule) As Boolean
        Get
            Return Target.InstanceGuid.Equals(other.InstanceGuid)
        End Get
    End Property

    ''' <summary>
    ''' Compares Guid instead, so any instance of the same module type counts as a match.
    ''' </summary>
    Public Readonly Property TargetTypeEquals(ByVal other As IPaletteModule) As Boolean
        Get
            Return Target.Guid.Equals(other.Guid)
        End Get
    End Property
End Class
