
''' <summary>
''' Represents a generic Simplebim module
''' </summary>
''' <remarks>The IModule is a base interface for all Simplebim modules.
''' This interface contains properties that save its unique ID (the Guid), the name of the module,
''' a detailed description, and an image representing the module
''' </remarks>
Public Interface IModule

    ''' <summary>
    ''' The Guid is the module's unique identity, so it should not change between reads.
    ''' </summary>
    ReadOnly Property Guid As Guid

    ReadOnly Property Name As String

    ReadOnly Property Description As String

    ''' <summary>
    ''' Bitmap is IDisposable, so callers and implementers must agree who disposes it.
    ''' </summary>
    ReadOnly Property Image As System.Drawing.Bitmap

    ReadOnly Property Enabled As Boolean

End Interface
