' Reads and writes the settings of a movie control as keyed entries in the inherited
' configuration, with each Get or Is paired with a Set that uses the same key from
' Localization.KeyLookup. Flags go through the base on/off and visible/hidden helpers, text goes
' through string helpers or direct lookups, and lists, frames and colors go through typed Try
' reads. A missing key yields a default: Stopped, an empty string, an empty list or Nothing.
' Setters remove the key for empty or absent values, so empty and absent read back the same.
' AddTag and AddLink rebuild the whole list through a Get followed by a Set.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Editor.Addon.CMovie
Namespace ControlCMovieSettings
Friend Class MovieControlSettings
    Inherits configBase

    Friend Function GetPanelVisible() As Boolean
        Return MyBase.IsVisible(Localization.KeyLookup.GetString(298))
    End Function

    Friend Sub SetPanelVisible(ByVal value As Boolean)
        MyBase.SetVisibleHidden(Localization.KeyLookup.GetString(298), value)
    End Sub

    ''' <summary>
    ''' When the key is missing or not an integer, this returns Stopped. Otherwise the stored
    ''' integer is cast without a range check, so a number outside the enum comes back as an
    ''' undefined PlaybackState value rather than failing.
    ''' </summary>
    Friend Function GetMovieMode() As ControlCMovie.PlaybackState

        Dim x As Integer

        If MyBase.Configuration.TryGetIntegerValue(Localization.KeyLookup.GetString(336), x) = False Then

            Return ControlCMovie.PlaybackState.Stopped

        End If

        Return CType(x, ControlCMovie.PlaybackState)

    End Function

    ''' <summary>
    ''' The enum is stored as its integer text, so a member whose value is 2 is written as "2" and
    ''' read back by GetMovieMode through TryGetIntegerValue.
    ''' </summary>
    Friend Sub SetMovieMode(ByVal value As ControlCMovie.PlaybackState)
        MyBase.Configuration.Add(Localization.KeyLookup.GetString(336), CInt(value).ToString())
    End Sub

    Friend Function GetLabel() As String
        Return MyBase.GetStringOrDefault(Localization.KeyLookup.GetString(584), String.Empty)
    End Function

    Friend Sub SetLabel(ByVal value As String)
        MyBase.SetOrRemoveString(Localization.KeyLookup.GetString(584), value)
    End Sub

    ''' <summary>
    ''' Whitespace-only titles count as no title, even when such a value is stored.
    ''' </summary>
    Friend Function HasTitle() As Boolean
        Return String.IsNullOrWhiteSpace(GetTitle()) = False
    End Function

    Friend Function GetTitle() As String
        Return MyBase.GetStringOrDefault(Localization.KeyLookup.GetString(668), String.Empty)
    End Function

    Friend Sub SetTitle(ByVal value As String)
        MyBase.SetOrRemoveString(Localization.KeyLookup.GetString(668), value)
    End Sub

    Friend Function HasSubtitle() As Boolean
        Return String.IsNullOrWhiteSpace(GetSubtitle()) = False
    End Function

    ''' <summary>
    ''' Unlike GetTitle, this reads the raw configuration directly. A missing key yields
    ''' String.Empty instead of Nothing, so callers never have to handle null.
    ''' </summary>
    Friend Function GetSubtitle() As String
        Dim value As String = Nothing
        If MyBase.Configuration.TryGetValue(Localization.KeyLookup.GetString(760), value) = False Then
            Return String.Empty
        End If

        Return value
    End Function

    ''' <summary>
    ''' Null or empty text removes the key. Whitespace-only text is still stored, but HasSubtitle
    ''' then reports False for it.
    ''' </summary>
    Friend Sub SetSubtitle(ByVal value As String)
        If String.IsNullOrEmpty(value) Then
            MyBase.Configuration.Remove(Localization.KeyLookup.GetString(760))
            Return
        End If

        MyBase.Configuration.Add(Localization.KeyLookup.GetString(760), value)
    End Sub

    Friend Function HasTags() As Boolean
        Return GetTags().Count > 0
    End Function

    ''' <summary>
    ''' A missing key gives a new empty list each call, so changing that list does not touch the
    ''' configuration until SetTags is called.
    ''' </summary>
    Friend Function GetTags() As List(Of String)

        Dim modelObjectIds As List(Of String) = Nothing

        If MyBase.Configuration.TryGetStringListValue(Localization.KeyLookup.GetString(844), modelObjectIds) = False Then
            Return New List(Of String)
        End If
        Return modelObjectIds
    End Function

    ''' <summary>
    ''' An empty or null list removes the key instead of storing an empty list, which keeps HasTags
    ''' False in both cases.
    ''' </summary>
    Friend Sub SetTags(ByVal value As List(Of String))
        If value Is Nothing OrElse value.Count = 0 Then
            MyBase.Configuration.Remove(Localization.KeyLookup.GetString(844))
            Return
        End If
        MyBase.Configuration.Add(Localization.KeyLookup.GetString(844), CType(value, IEnumerable(Of String)))
    End Sub

    ''' <summary>
    ''' Duplicates are not filtered. Adding "A" to ["A"] writes ["A","A"] back through SetTags.
    ''' </summary>
    Friend Sub AddTag(ByVal id As String)

        Dim l As List(Of String)

        l = GetTags()
        l.Add(id)
        SetTags(l)
    End Sub

    Friend Function HasLinks() As Boolean
        Return GetLinks().Count > 0
    End Function

    ''' <summary>
    ''' This mirrors GetTags but uses its own key, so tags and links are kept apart.
    ''' </summary>
    Friend Function GetLinks() As List(Of String)

        Dim modelObjectIds As List(Of String) = Nothing

        If MyBase.Configuration.TryGetStringListValue(Localization.KeyLookup.GetString(890), modelObjectIds) = False Then
            Return New List(Of String)
        End If
        Return modelObjectIds
    End Function

    Friend Sub SetLinks(ByVal value As List(Of String))
        If value Is Nothing OrElse value.Count = 0 Then
            MyBase.Configuration.Remove(Localization.KeyLookup.GetString(890))
            Return
        End If
        MyBase.Configuration.Add(Localization.KeyLookup.GetString(890), CType(value, IEnumerable(Of String)))
    End Sub

    ''' <summary>
    ''' The link list is read, appended to and written back whole, with no duplicate check.
    ''' </summary>
    Friend Sub AddLink(ByVal id As String)

        Dim l As List(Of String)

        l = GetLinks()
        l.Add(id)
        SetLinks(l)
    End Sub

    Friend Function IsEnabled() As Boolean
        Return MyBase.IsOn(Localization.KeyLookup.GetString(534))
    End Function

    Friend Sub SetEnabled(ByVal value As Boolean)
        MyBase.SetOnOff(Localization.KeyLookup.GetString(534), value)
    End Sub

    ''' <summary>
    ''' IsEnabled and IsShown pass the same key (534) to different base helpers, one for on/off and
    ''' one for visible/hidden. The same pairing holds for keys 618 and 656.
    ''' </summary>
    Friend Function IsShown() As Boolean
        Return MyBase.IsVisible(Localization.KeyLookup.GetString(534))
    End Function

    Friend Sub SetShown(ByVal value As Boolean)
        MyBase.SetVisibleHidden(Localization.KeyLookup.GetString(534), value)
    End Sub

    Friend Function IsLocked() As Boolean
        Return MyBase.IsOn(Localization.KeyLookup.GetString(618))
    End Function

    Friend Sub SetLocked(ByVal value As Boolean)
        MyBase.SetOnOff(Localization.KeyLookup.GetString(618), value)
    End Sub

    Friend Function IsHighlighted() As Boolean
        Return MyBase.IsVisible(Localization.KeyLookup.GetString(618))
    End Function

    Friend Sub SetHighlighted(ByVal value As Boolean)
        MyBase.SetVisibleHidden(Localization.KeyLookup.GetString(618), value)
    End Sub

    Friend Function IsMuted() As Boolean
        Return MyBase.IsOn(Localization.KeyLookup.GetString(656))
    End Function

    Friend Sub SetMuted(ByVal value As Boolean)
        MyBase.SetOnOff(Localization.KeyLookup.GetString(656), value)
    End Sub

    Friend Function IsBadgeShown() As Boolean
        Return MyBase.IsVisible(Localization.KeyLookup.GetString(656))
    End Function

    Friend Sub SetBadgeShown(ByVal value As Boolean)
        MyBase.SetVisibleHidden(Localization.KeyLookup.GetString(656), value)
    End Sub

    ''' <summary>
    ''' A missing or non-integer value yields Nothing, which callers can tell apart from frame 0.
    ''' </summary>
    Friend Function GetStartFrame() As Nullable(Of Integer)
        Dim value As Integer
        If MyBase.Configuration.TryGetIntegerValue(Localization.KeyLookup.GetString(362), value) = False Then
            Return Nothing
        End If
        Return value
    End Function

    ''' <summary>
    ''' Nothing removes the key. Any other value is written as a Double, so 120 is stored as 120.0
    ''' and read back through TryGetIntegerValue.
    ''' </summary>
    Friend Sub SetStartFrame(ByVal value As Nullable(Of Integer))
        If value.HasValue = False Then
            MyBase.Configuration.Remove(Localization.KeyLookup.GetString(362))
            Return
        End If
        MyBase.Configuration.Add(Localization.KeyLookup.GetString(362), CDbl(value.Value))
    End Sub

    Friend Function GetEndFrame() As Nullable(Of Integer)
        Dim value As Integer
        If MyBase.Configuration.TryGetIntegerValue(Localization.KeyLookup.GetString(410), value) = False Then
            Return Nothing
        End If
        Return value
    End Function

    ''' <summary>
    ''' Same as SetStartFrame, but for the end-frame key. No ordering between the start and end
    ''' frames is checked here.
    ''' </summary>
    Friend Sub SetEndFrame(ByVal value As Nullable(Of Integer))
        If value.HasValue = False Then
            MyBase.Configuration.Remove(Localization.KeyLookup.GetString(410))
            Return
        End If
        MyBase.Configuration.Add(Localization.KeyLookup.GetString(410), CDbl(value.Value))
    End Sub

    ''' <summary>
    ''' Nothing means no RGB value is stored or it could not be parsed.
    ''' </summary>
    Friend Function GetColor() As Nullable(Of Color)
        Dim value As Color
        If MyBase.Configuration.TryGetRgbValue(Localization.KeyLookup.GetString(462), value) = False Then
            Return Nothing
        End If
        Return value
    End Function

    ''' <summary>
    ''' Passing Nothing clears the stored color instead of writing a default color.
    ''' </summary>
    Friend Sub SetColor(ByVal value As Nullable(Of Color))
        If value.HasValue = False Then
            MyBase.Configuration.Remove(Localization.KeyLookup.GetString(462))
            Return
        End If
        MyBase.Configuration.Add(Localization.KeyLookup.GetString(462), value.Value)
    End Sub

    ''' <summary>
    ''' Pinned uses only the on/off helper. Unlike the other flag keys, key 944 has no
    ''' visible/hidden counterpart here.
    ''' </summary>
    Friend Function IsPinned() As Boolean
        Return MyBase.IsOn(Localization.KeyLookup.GetString(944))
    End Function

    Friend Sub SetPinned(ByVal value As Boolean)
        MyBase.SetOnOff(Localization.KeyLookup.GetString(944), value)
    End Sub

End Class
End Namespace
