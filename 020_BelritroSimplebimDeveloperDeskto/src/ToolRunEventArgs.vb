Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.Runtime.Loader

''' <summary>
''' Event arguments passed when a run of a tool or tool-module finishes.
''' </summary>
Public Class ToolRunEventArgs

   'Fields
   '-----------------------------------------------------------------------------------

   ''' <summary>
   ''' The module that fired this event.
   ''' </summary>
   Private ReadOnly _moduleInfo As ModuleInfo

   ''' <summary>
   ''' True if the command can be undone, false if not. If undo actions have been taken,
   ''' the undo command will then not be in the list of undo commands. However, the
   ''' redo command will then be in the list if this value is set to true.
   ''' </summary>
   Private ReadOnly _isUndoable As Boolean

   ''' <summary>
   ''' Boolean value whether the base document was actually changed.
   ''' </summary>
   Private ReadOnly _didSomething As Boolean

   ''' <summary>
   ''' Boolean value used to see if an error occured during the execution of the tool.
   ''' </summary>
   Private ReadOnly _failed As Boolean

   ''' <summary>
   ''' Boolean value to see if the user cancelled the execution of a tool.
   ''' </summary>
   Private ReadOnly _cancelled As Boolean

   'Constructors
   '---------------------------------------------------------------------------------

   ''' <summary>
   ''' Constructs a result that signifies that something went wrong or the user cancelled.
   ''' </summary>
   ''' <seealso cref="_failed"/>
   Friend Sub New(failed As Boolean, cancelled As Boolean)
      ' With this constructor ModuleInfo stays Nothing and IsUndoable and DidSomething stay
      ' False. Both flags may be True, and both may be False.
      _failed = failed
      _cancelled = cancelled
   End Sub

   ''' <summary>
   ''' Constructs a ToolRunEventArgs using all properties this class can take
   ''' on as result.
   ''' </summary>
   Friend Sub New(moduleInfo As ModuleInfo, isUndoable As Boolean, didSomething As Boolean)
      ' With this constructor Failed and Cancelled stay False, so a result that has a module
      ' never reports failure or cancellation.
      _moduleInfo = moduleInfo
      _isUndoable = isUndoable
      _didSomething = didSomething
   End Sub

   'Properties
   '---------------------------------------------------------------------------------

   ''' <summary>
   ''' The module that fired this event.
   ''' </summary>
   ''' <seealso cref="_moduleInfo"/>
   Public ReadOnly Property ModuleInfo() As ModuleInfo
      Get
         ' Nothing when the failure or cancel constructor built this instance; check Failed and
         ' Cancelled before use.
         Return _moduleInfo
      End Get
   End Property

   ''' <summary>
   ''' True if the command can be fully undone, false if not.
   ''' </summary>
   ''' <seealso cref="_isUndoable"/>
   Public ReadOnly Property IsUndoable() As Boolean
      Get
         ' Always False when the failure or cancel constructor built this instance.
         Return _isUndoable
      End Get
   End Property

   ''' <summary>
   ''' True if the command had any effect, false if not.
   ''' </summary>
   ''' <seealso cref="_didSomething"/>
   Public ReadOnly Property DidSomething() As Boolean
      Get
         ' Always False when the failure or cancel constructor built this instance.
         Return _didSomething
      End Get
   End Property

   ''' <summary>
   ''' True if the tool or tool-module encountered an internal error, false if not.
   ''' </summary>
   ''' <seealso cref="_failed"/>
   Public ReadOnly Property Failed As Boolean
      Get
         Return _failed
      End Get
   End Property

   ''' <summary>
   ''' True if the user cancelled the execution of a tool, false if not.
   ''' </summary>
   ''' <seealso cref="_cancelled"/>
   Public ReadOnly Property Cancelled As Boolean
      Get
         Return _cancelled
      End Get
   End Property
End Class
