' Keeps modules keyed by the string form of their Guid, and reports an error instead of adding a
' module whose Guid is already present.
Imports System.Collections.ObjectModel
Imports System.Globalization

Namespace Loader
    Public Class ModuleInfoCollection
        Inherits KeyedCollection(Of String, ModuleInfo)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Because the key is Guid.ToString, lookups with Contains and Item must use that same
        ''' string form.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(ByVal item As ModuleInfo) As String
            Return item.Guid.ToString
        End Function

        ''' <summary>
        ''' Shadows hides the base Add, so the duplicate check only runs when the call is made
        ''' through a ModuleInfoCollection reference.
        ''' </summary>
        Public Shadows Sub Add(item As ModuleInfo)

            If Not (MyBase.Contains(item.Guid.ToString)) Then
                MyBase.Add(item)
            Else
                Dim message As String = String.Format(CultureInfo.CurrentCulture, "", item.Guid, item.Name, MyBase.Item(item.Guid.ToString).Name)
                Application.ReportError(message)

            End If
        End Sub
    End Class
End Namespace
