' Holds the definition of a classification system to add from a template. It keeps the system's
' descriptive metadata, a list of reference tokens, and a tree of AddClassificationSystemItem
' entries in ChildItems.
Namespace TemplateItem
<Diagnostics.DebuggerDisplay("{Name}")>
Public Class AddClassificationSystem
  Inherits GroupItemBase
  Public Sub New(ByVal name As String, ByVal source As String, ByVal edition As String, ByVal editionDate As String, ByVal description As String, ByVal location As String, ByVal referenceTokens As List(Of String))
    Me.Name = name
    Me.Source = source
    Me.Edition = edition
    Me.EditionDate = editionDate
    Me.Description = description
    Me.Location = location
    Me.ReferenceTokens = referenceTokens
  End Sub
  Public ReadOnly Property Name As String
  Public ReadOnly Property Source As String
  Public ReadOnly Property Edition As String
  Public ReadOnly Property EditionDate As String
  Public ReadOnly Property Description As String
  Public ReadOnly Property Location As String
  Public ReadOnly Property ReferenceTokens As List(Of String)
  ''' <summary>
  ''' Starts empty and is filled after construction, because the constructor does not set it.
  ''' </summary>
  Public ReadOnly Property ChildItems As New List(Of Belritro.Simplebim.Editor.Core.Template.TemplateItem.AddClassificationSystemItem)
  ''' <summary>
  ''' Only Name is required; every other field may be empty or Nothing.
  ''' </summary>
  Public Overrides ReadOnly Property IsValid As Boolean
    Get
      If String.IsNullOrEmpty(Me.Name) Then
        Return False
      Else
        Return True
      End If
    End Get
  End Property
End Class
End Namespace
