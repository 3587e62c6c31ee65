Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports System.Drawing

Namespace ReferenceStyles

    Friend Class ReferenceStyle


        Friend ReadOnly Property Color As Color

        Friend ReadOnly Property Transparency As Transparency


        ''' <summary>
        ''' the constructor may need some settings about things not inside the cube
        ''' accepting settings after creating the style reduces the dependency - you can use one style for all
        ''' </summary>
        ''' <param name="colorSetting"></param>
        ''' <param name="transparencySetting"></param>
        Public Sub New(
                       colorSetting As Color,
                       transparencySetting As Transparency
                       )
            Me.Color = colorSetting
            Me.Transparency = transparencySetting
        End Sub

        ''' <summary>
        ''' add only if the value is new
        ''' </summary>
        ''' <param name="value"></param>
        Friend Sub AddReference(value As CellValues.ReferenceValue)
            ' Contains relies on the value's own Equals and scans the whole list, so each add is
            ' linear in its length.
            If Not Me.References.Contains(value) Then
                Me.References.Add(value)
            End If
        End Sub

        Friend Property References As List(Of CellValues.ReferenceValue)


        Public Overrides Function GetHashCode() As Integer
            Dim temporaryCol As Color
            ' The default Color hashes to 0. Transparency is left out, which stays consistent with
            ' Equals because equal styles always share a colour.
            If Me.Color <> temporaryCol Then
                Return Me.Color.GetHashCode()
            Else
                Return 0
            End If
        End Function

        Public Overrides Function Equals(o As Object) As Boolean
            If o Is Nothing Then Return False

            If Not TypeOf o Is ReferenceStyle Then
                Return False
            End If

            Dim другой As ReferenceStyle = DirectCast(o, ReferenceStyle)
            ' System.Drawing colour equality also compares how the colour was made, so a named
            ' colour and the same ARGB value differ.
            If Me.Color <> другой.Color Then
                Return False
            End If

            If Me.Transparency <> другой.Transparency Then
                Return False
            End If

            Return True
        End Function


    End Class

End Namespace
