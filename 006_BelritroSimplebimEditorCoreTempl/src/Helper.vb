' Looks up an identity in a cube by key or by name, with an optional case-insensitive fallback on
' names.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Public Class Helper
  ''' <summary>
  ''' The constructor is private, so the class is used only through its shared members.
  ''' </summary>
  Private Sub New()
  End Sub

  ''' <summary>
  ''' Tries the exact key first. Only if that fails and ignoreCase is set does it scan every
  ''' identity, taking the first whose Name matches under a current-culture case-insensitive
  ''' comparison.
  ''' </summary>
  Friend Shared Function TryGetIdentity(ByVal keyOrName As String, ByVal ignoreCase As Boolean, ByVal cube As Cube, ByRef identity As IdentityBase) As Boolean
    Dim result As Boolean
    If cube.Identities.TryGetValue(keyOrName, identity) Then
      result = True
    ElseIf ignoreCase Then
      result = False
      For Each item As IdentityBase In cube.Identities
        If item.Name.Equals(keyOrName, StringComparison.CurrentCultureIgnoreCase) Then
          identity = item
          result = True
          Exit For
        End If
      Next
    Else
      result = False
    End If
    Return result
  End Function

End Class
