Imports System.Windows.Forms
Imports Belritro.Simplebim.Editor.Desktop.Modules.Basic.Controls
Imports Infragistics.Win.UltraWinEditors
Imports Xunit

Public Class PointControlTests

    ''' <summary>
    ''' Find searches the whole control tree. Single throws unless exactly one control has that
    ''' name, so a renamed or duplicated designer control fails the test here.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(owner As Control, name As String) As T
        Return DirectCast(owner.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub InputLoadsValuesAndRaisesValueChangedOnlyWhenEdited()
        Using input As New control3DPointInput()
            Dim changes As Integer = 0
            AddHandler input.ValueChanged, Sub(s, e) changes += 1

            ' The arguments are X, Y, Z, unit and the text shown for an empty value. Y is Nothing,
            ' so uneY shows "(none)". Loading raises no ValueChanged.
            input.LoadValues(1.5, Nothing, -2.25, "m", "(none)")

            Assert.Equal(0, changes)
            Assert.Equal(1.5, input.X)
            Assert.Null(input.Y)
            Assert.Equal(-2.25, input.Z)
            Assert.Equal("m", input.Unit)
            Assert.Equal("(none)", Find(Of UltraNumericEditor)(input, "uneY").Text)

            ' UpButton steps the editor as a user would. X goes from 1.5 to 2.5, and this edit
            ' raises ValueChanged once.
            Find(Of UltraNumericEditor)(input, "uneX").UpButton()

            Assert.Equal(1, changes)
            Assert.Equal(2.5, input.X)

            ' Unloading clears X and Unit without raising ValueChanged.
            input.UnloadValues()
            Assert.Null(input.X)
            Assert.Null(input.Unit)
            Assert.Equal(1, changes)
        End Using
    End Sub

    <Fact>
    Public Sub DisplayShowsValuesUnitAndNullText()
        Using display As New control3DPointDisplay()
            display.LoadValues(1.5, Nothing, 3, "mm", "-")

            ' The expected text is 1.5.ToString(), so it follows the current culture's decimal
            ' mark. Z, given as 3, shows "3".
            Assert.Equal(1.5.ToString(), Find(Of Label)(display, "ulblValueX").Text)
            Assert.Equal("-", Find(Of Label)(display, "ulblValueY").Text)
            Assert.Equal("3", Find(Of Label)(display, "ulblValueZ").Text)
            Assert.Equal("mm", Find(Of UltraComboEditor)(display, "uceUnit").Text)

            ' After unloading, the labels and the unit combo show empty text.
            display.UnloadValues()
            Assert.Equal("", Find(Of Label)(display, "ulblValueX").Text)
            Assert.Equal("", Find(Of UltraComboEditor)(display, "uceUnit").Text)
        End Using
    End Sub

End Class
