' Describes a named, coloured resource of a given type, identified by a GUID key made in the
' constructor. Equality needs both Key and Name to match, while hashing and ordering use Key
' alone.
Namespace Belritro.Simplebim.Editor.Addon.CMovie
Public Class Resource
    Implements IComparable(Of Resource)
    Public Property Name As String
    Public Property Key As String
    Public Property ResourceType As ResourceType
    Public Property Color As Color

    ''' <summary>
    ''' Each resource gets a key of its own, the owner key its tasks are bound under.
    ''' </summary>
    Public Sub New(name As String, resourceType As ResourceType, color As Color)
        Me.Name = name
        ' A fresh GUID string each time, so two resources built from identical arguments are still
        ' unequal.
        Me.Key = System.Guid.NewGuid().ToString()
        Me.ResourceType = resourceType
        Me.Color = color
    End Sub

    Public Overrides Function GetHashCode() As Integer
        Return Me.Key.GetHashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        If TypeOf obj Is Resource Then
            Dim x = DirectCast(obj, Resource)
            If Me.Key <> x.Key Then Return False
            If Me.Name <> x.Name Then Return False
            Return True
        Else
            Return False
        End If
    End Function

#Region "IComparable<Resource> interface implementation"

    Public Function CompareTo(other As Resource) As Integer Implements IComparable(Of Resource).CompareTo
        ' Ordering compares the GUID key strings, so sorted order has no relation to creation
        ' order or name.
        Return Me.Key.CompareTo(other.Key)
    End Function

#End Region
End Class
End Namespace
