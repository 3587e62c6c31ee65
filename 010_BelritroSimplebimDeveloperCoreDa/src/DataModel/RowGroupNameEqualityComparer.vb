' Supplies a row-group equality comparer that treats any two row groups as equal, since AreEqual
' returns True without reading its arguments. ConfigureFromString ignores its input and
' GetConfigurationAsString returns an empty string, so saving and restoring it changes nothing.
' The fixed Guid gives it a stable identity.
Imports Belritro.Simplebim.Developer.Core.Application
Imports jalroNia.Core.Decimator

Namespace DataModel
    Public Class RowGroupNameEqualityComparer
        Implements IRowGroupEqualityComparer

        Public ReadOnly Property Guid As Guid Implements IRowGroupEqualityComparer.Guid
            Get
                Return New Guid("EC897B01-D719-4AC1-9AAE-96F0CAE02211")
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IRowGroupEqualityComparer.Name
            Get
                Return "Finnst ikke"
            End Get
        End Property

        Public Sub ConfigureFromString(value As String) Implements IRowGroupEqualityComparer.ConfigureFromString
        End Sub

        Public Function AreEqual(first As RowGroupBase, second As RowGroupBase) As Boolean Implements IRowGroupEqualityComparer.AreEqual
            Return True
        End Function

        Public Function GetConfigurationAsString() As String Implements IRowGroupEqualityComparer.GetConfigurationAsString
            Return String.Empty
        End Function
    End Class
End Namespace
