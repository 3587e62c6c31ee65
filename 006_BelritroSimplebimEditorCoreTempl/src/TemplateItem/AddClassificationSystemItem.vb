' Describes one entry of a classification system, which can nest further entries through its own
' ChildItems.
Namespace TemplateItem
<Diagnostics.DebuggerDisplay("{Identification} {Name}")>
Public Class AddClassificationSystemItem
  Inherits TemplateItemBase
  Public ReadOnly Property Identification As String
  Public ReadOnly Property Name As String
  Public ReadOnly Property Description As String
  Public ReadOnly Property Location As String
  Public ReadOnly Property Sort As String
  Public ReadOnly Property ChildItems As New List(Of Belritro.Simplebim.Editor.Core.Template.TemplateItem.AddClassificationSystemItem)
  ''' <summary>
  ''' An entry is valid only if it has both an identification and a name.
  ''' </summary>
  Public Overrides ReadOnly Property IsValid As Boolean
    Get
      If String.IsNullOrEmpty(Me.Identification) = True Then
        Return False
      ElseIf String.IsNullOrEmpty(Me.Name) Then
        Return False
      Else
        Return True
      End If
    End Get
  End Property

  ''' <summary>
  ''' The parameters come in a different order from the properties, with name fourth. Sort arrives
  ''' as an Integer and is stored as text, so 12 becomes "12".
  ''' </summary>
  Public Sub New(identification As String, description As String, location As String, name As String, sort As Integer)
    _Identification = identification
    _Description = description
    _Location = location
    _Name = name
    _Sort = sort.ToString()
  End Sub
End Class
End Namespace
