Namespace Layers

''' <summary>
''' Base interface for applying templates
''' </summary>
''' <remarks></remarks>
Public Interface ITemplateModule
  Inherits IModule

  ''' <summary>
  ''' 
  ''' </summary>
  ''' <param name="modelView"></param>
  ''' <remarks></remarks>
  Sub Apply(ByVal modelView As DataModelView.ModelView)

  ''' <summary>
  ''' Get the layer modifies the model view
  ''' </summary>
  ReadOnly Property ModelViewChanged As Boolean

  ''' <summary>
  ''' Read ModelViewChanged, ModelChanged and ReferenceGeometryChanged after Apply to learn which
  ''' parts it altered.
  ''' </summary>
  ReadOnly Property ModelChanged() As Boolean

  ReadOnly Property ReferenceGeometryChanged() As Boolean

End Interface

''' <summary>
''' This extends ITemplateModule with the undo information for the last applied layer.
''' </summary>
Public Interface ITemplateModule2
  Inherits ITemplateModule

  ''' <summary>
  ''' OldNames holds the names needed to undo the last applied layer.
  ''' </summary>
  ReadOnly Property IsUndoable() As Boolean

  ''' <summary>
  ''' Return the old names of the last applied layer (to undo)
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property OldNames() As ObjectModel.ReadOnlyCollection(Of String)

End Interface
End Namespace
