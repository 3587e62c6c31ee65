' Written for the launcher from its callers (no part holds the desktop-side Settings): the
' desktop values the launcher reads from and writes to the settings file.
Imports Belritro.Simplebim.Developer.Core.Settings

Namespace Belritro.Simplebim.Editor.Desktop.Common

    Public NotInheritable Class Settings

        Private Const FormPositionNode As String = "FormPosition"

        Public Shared Property IsSingleAddon As Boolean

        Public Shared Property SingleAddonImage As Image

        Public Shared Property SelectAddonsAtStartup As Boolean

        Public Shared Property LatestNewsId As Integer

        Public Shared ReadOnly Property ModelViewOrder As New List(Of String)

        Public Shared ReadOnly Property HiddenModelViews As New List(Of String)

        Public Shared ReadOnly Property News As New List(Of NewsItem)

        ' An item whose ID is already listed is not added twice.
        Public Shared Sub AddNewsItemSafe(ByVal item As NewsItem)
            If Not News.Exists(Function(n) n.ID = item.ID) Then
                News.Add(item)
            End If
        End Sub

        ' Newest first.
        Public Shared Sub SortNews()
            News.Sort(Function(a, b) b.Created.CompareTo(a.Created))
        End Sub

        Public Shared Sub PersistFormPosition(ByVal form As Form, ByVal settings As ApplicationSettings)
            Dim bounds As Rectangle = If(form.WindowState = FormWindowState.Normal, form.Bounds, form.RestoreBounds)
            ' A minimized frame is stored as Normal, so the next start does not open minimized.
            settings.SetOrAddValue(FormPositionNode, "WindowState", If(form.WindowState = FormWindowState.Maximized, CInt(FormWindowState.Maximized), CInt(FormWindowState.Normal)))
            settings.SetOrAddValue(FormPositionNode, "Left", bounds.Left)
            settings.SetOrAddValue(FormPositionNode, "Top", bounds.Top)
            settings.SetOrAddValue(FormPositionNode, "Width", bounds.Width)
            settings.SetOrAddValue(FormPositionNode, "Height", bounds.Height)
        End Sub

        ' Without a stored size the form keeps its own position.
        Public Shared Sub RestoreFormPosition(ByVal form As Form, ByVal settings As ApplicationSettings)
            Dim width As Integer = settings.GetIntegerValue(FormPositionNode, "Width", 0).Value
            Dim height As Integer = settings.GetIntegerValue(FormPositionNode, "Height", 0).Value
            If width <= 0 OrElse height <= 0 Then Return
            form.StartPosition = FormStartPosition.Manual
            form.Bounds = New Rectangle(settings.GetIntegerValue(FormPositionNode, "Left", 0).Value, settings.GetIntegerValue(FormPositionNode, "Top", 0).Value, width, height)
            form.WindowState = CType(settings.GetIntegerValue(FormPositionNode, "WindowState", 0).Value, FormWindowState)
        End Sub

    End Class

End Namespace
