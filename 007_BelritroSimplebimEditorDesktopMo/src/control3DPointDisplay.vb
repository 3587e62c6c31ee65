''' <summary>
''' Shows a nullable X, Y, Z point and its unit in three labels and a one-item unit combo, with
''' missing coordinates shown as a caller-supplied null text. LoadValues stores the unit and null
''' text before setting the coordinates, so ShowValue already uses the new text. UnloadValues clears
''' it all, so labels for Nothing coordinates get a Nothing text. The write-only coordinate setters
''' keep a copy only while a value is loaded.
''' </summary>
Public Class control3DPointDisplay

#Region "declarations"

    Private strUnit As String
    Private strNullText As String
    Private booValueLoaded As Boolean
    Private strUnitCopy As String
    Private dblXCopy As Double?
    Private dblYCopy As Double?
    Private dblZCopy As Double?

#End Region

#Region "methods"

    Public Sub LoadValues(x As Double?, y As Double?, z As Double?, unit As String, nullText As String)

        strUnit = unit
        uceUnit.Items.Clear()
        ' With a Nothing unit the combo stays empty.
        If unit IsNot Nothing Then uceUnit.Items.Add(unit)
        uceUnit.Value = unit
        strNullText = nullText
        booValueLoaded = True
        strUnitCopy = unit

        ' These come after booValueLoaded is set, so each setter also records its copy.
        Me.X = x
        Me.Y = y
        Me.Z = z

    End Sub

    Public Sub UnloadValues()

        strUnit = Nothing
        uceUnit.Items.Clear()
        strNullText = Nothing
        ' Nothing assigned to a Boolean gives False, so the setters below don't store copies.
        booValueLoaded = Nothing
        strUnitCopy = Nothing
        dblXCopy = Nothing
        dblYCopy = Nothing
        dblZCopy = Nothing

        Me.X = Nothing
        Me.Y = Nothing
        Me.Z = Nothing

    End Sub

#End Region

#Region "properties"

    Public WriteOnly Property X As Nullable(Of Double)
        Set(value As Nullable(Of Double))
            If booValueLoaded Then

                dblXCopy = value

            End If
            ShowValue(ulblValueX, value)
        End Set
    End Property
    Public WriteOnly Property Y As Nullable(Of Double)
        Set(value As Nullable(Of Double))
            If booValueLoaded Then

                dblYCopy = value

            End If
            ShowValue(ulblValueY, value)
        End Set
    End Property
    Public WriteOnly Property Z As Nullable(Of Double)
        Set(value As Nullable(Of Double))
            If booValueLoaded Then

                dblZCopy = value

            End If
            ShowValue(ulblValueZ, value)
        End Set
    End Property

#End Region

#Region "events"

    Private Sub uceUnit_SelectionChanged(sender As Object, e As System.EventArgs)

    End Sub

#End Region

#Region "internal functions"

    Private Sub ShowValue(ulbl As Infragistics.Win.Misc.UltraLabel, value As Nullable(Of Double))

        If value Is Nothing Then

            ulbl.Text = strNullText

        Else

            ' The Double becomes text by implicit conversion, so the current culture sets the
            ' format.
            ulbl.Text = value

        End If

    End Sub

#End Region

End Class
