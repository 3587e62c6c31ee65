' Exposes a ReferenceValueList as a sequence of rows resolved against a Model. Each enumeration
' hands the list and model to a new ReferenceValueRowEnumerator, which does the resolving. Dispose
' only drops the two references.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.ReferenceData

Namespace DataModel.CellValues
Public Class ReferenceValueListRows
    Implements IEnumerable(Of Row), IDisposable

    Private Property List As ReferenceValueList

    Private Property Model As Model

    Private Property Disposed As Boolean

    Friend Sub New(ByVal list As ReferenceValueList, ByVal model As Model)
        Me.List = list
        Me.Model = model
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
        ' Each call starts an independent pass with its own position. It must happen before
        ' Dispose, which clears List and Model.
        Return New ReferenceValueRowEnumerator(Me.List, Me.Model)
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function

#Region "IDisposable Support"

    ''' <summary>
    ''' Only the disposing path clears fields; the flag makes repeat calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.Disposed Then
            If disposing Then
                Me.List = Nothing
                Me.Model = Nothing
            End If
            Me.Disposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
