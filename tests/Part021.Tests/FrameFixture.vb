Imports System.IO
Imports System.Reflection
Imports Belritro.Simplebim.Developer.Desktop.Frame

''' <summary>
''' A DockFrame made the way FrameFactory makes it once its licence check has passed, with a
''' folder of its own, and a ribbon click as the ribbon manager reports it.
''' </summary>
Public MustInherit Class FrameFixture
    Implements IDisposable

    Protected ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "Part021.Tests." & Guid.NewGuid().ToString("N"))
    Protected ReadOnly _frame As DockFrame

    Protected Sub New(show As Boolean)
        Directory.CreateDirectory(_folder)
        _frame = CType(Activator.CreateInstance(GetType(DockFrame), BindingFlags.Instance Or BindingFlags.NonPublic, Nothing,
                                                New Object() {New List(Of String), New List(Of String), Nothing, Nothing}, Nothing), DockFrame)
        If show Then
            _frame.Show()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _frame.Dispose()
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>A ribbon click as the ribbon manager reports it (context, tool name, tag).</summary>
    Protected Sub Click(context As RibbonContext, toolName As String, Optional tag As Object = Nothing, Optional parameter As String = Nothing)
        Dim argsType = GetType(DockFrame).Assembly.GetType("RibbonEvents.RibbonTabContextEventArgs")
        Dim args = Activator.CreateInstance(argsType, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing,
                                            New Object() {context, toolName, Guid.Empty, Nothing, tag, Nothing, parameter}, Nothing)
        GetType(DockFrame).GetMethod("DoRibbonToolClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(_frame, New Object() {Nothing, args})
    End Sub

End Class
