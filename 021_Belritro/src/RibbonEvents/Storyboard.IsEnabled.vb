' Bundles a ribbon tab's context, key, ribbon id and tab into read-only event data, optionally
' with a tag, description and title. The values are set only by the constructors and cannot be
' changed afterwards.
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Desktop.Ribbon

Namespace RibbonEvents
Friend Class RibbonTabContextEventArgs
    Inherits EventArgs

    Friend Sub New(ByVal context As RibbonContext, ByVal tabKey As String, ByVal ribbonId As Guid, ByVal tab As IWithRibbonTab, ByVal tag As Object, ByVal description As String, ByVal title As String)
        Me.GetContext = context
        Me.GetTabKey = tabKey
        Me.GetRibbonId = ribbonId
        Me.GetTab = tab
        Me.GetTag = tag
        Me.GetDescription = description
        Me.GetTitle = title
    End Sub
    ''' <summary>
    ''' Shorter form for callers that have no tag, description or title; those three properties then
    ''' read as Nothing.
    ''' </summary>
    Friend Sub New(ByVal context As RibbonContext, ByVal tabKey As String, ByVal ribbonId As Guid, ByVal tab As IWithRibbonTab)
        Me.GetContext = context
        Me.GetTabKey = tabKey
        Me.GetRibbonId = ribbonId
        Me.GetTab = tab
        Me.GetTag = Nothing
        Me.GetDescription = Nothing
        Me.GetTitle = Nothing
    End Sub
    ''' <summary>
    ''' Unlike the other properties, the key is Friend, so only code in the same assembly can read
    ''' it.
    ''' </summary>
    Friend ReadOnly Property GetTabKey As String
    Public ReadOnly Property GetContext As RibbonContext
    Public ReadOnly Property GetRibbonId As Guid
    Public ReadOnly Property GetTab As IWithRibbonTab
    Public ReadOnly Property GetTag As Object
    Public ReadOnly Property GetDescription As String
    Public ReadOnly Property GetTitle As String
End Class
End Namespace
