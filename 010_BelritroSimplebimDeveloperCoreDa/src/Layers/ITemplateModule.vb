Namespace Layers
Public Interface ITemplateModule
    Inherits IModule

    ''' <summary>
    ''' Apply returns nothing; the three Changed properties are the only results this interface
    ''' exposes.
    ''' </summary>
    Sub Apply(ByVal modelView As DataCube.DataModelView.ModelView)
    ReadOnly Property ModelViewChanged() As Boolean
    ReadOnly Property ModelChanged() As Boolean
    ReadOnly Property ReferenceGeometryChanged() As Boolean

End Interface

'new interface was necessary because legacy code in belritro app and also external modules will fail
Public Interface ITemplateModule2
    Inherits ITemplateModule

    ReadOnly Property IsUndoable() As Boolean

    ''' <summary>
    ''' A ReadOnlyCollection, so callers cannot add or remove names through it.
    ''' </summary>
    ReadOnly Property OldNames As System.Collections.ObjectModel.ReadOnlyCollection(Of String)

End Interface
End Namespace
