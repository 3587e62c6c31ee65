' Holds a layer name with a list of references, adding each reference at most once, and treats two
' assignments as equal and hashes them by their layer names alone.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace Belritro.simplebim.Developer.Core.Modules.IFC4Dedravarex
Public Class layerAssignment
    Friend Property LayerName As String

    Friend Sub AddReference(ByVal target As ReferenceValue)
        If Not Me.References.Contains(target) Then Me.References.Add(target)
    End Sub

    Friend Property References As List(Of ReferenceValue)

    Public Overrides Function GetHashCode() As Integer
        ' Nothing and an empty name both hash to 0, which agrees with Equals, because the Visual
        ' Basic = operator treats Nothing and an empty string as equal.
        If Not String.IsNullOrEmpty(Me.LayerName) Then Return Me.LayerName.GetHashCode

        Return 0
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        If Not TypeOf obj Is layerAssignment Then Return False
        Dim p As layerAssignment = DirectCast(obj, layerAssignment)
        If Not Me.LayerName = p.LayerName Then Return False

        Return True
    End Function
End Class
End Namespace
