Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    Partial Public MustInherit Class TableRowCollection
        Implements IEnumerable(Of Row)




        ''' <summary>
        ''' Erzeugt eine neue Zeile.
        ''' </summary>
        ''' <returns>Die erzeugte neue Zeile</returns>
        Public Overloads Function Add(ByRef actorKey As ActorKey) As Row
            Dim row = AddInternal(actorKey)
            m_table.Model.OnRowAdded(row)
            Return row
        End Function




        ''' <summary>
        ''' Erzeugt eine neue Zeile, wobei keine Kontrolle durchgeführt wird, ob diese Zeile bereits existiert! Diese Methode führt zu schnellerer Iteration
        ''' bei der Erzeugung von vielen Zeilen, erhöht aber das Risiko für inkonsistente Daten.
        ''' </summary>
        ''' <returns>Die erzeugte neue Zeile</returns>
        Public Overloads Function AddUnsafe(keyValue As Integer) As Row
            ' No check is made here for an existing row with this keyValue, so a repeated number
            ' is not rejected.
            Dim row = AddInternal(keyValue)
            m_table.Model.OnRowAdded(row)
            Return row
        End Function


        ''' <summary>
        ''' Returns Nothing once the collection has been disposed.
        ''' </summary>
        Friend ReadOnly Property Table() As Table
            Get
                Return m_table
            End Get
        End Property





        Protected Sub CheckDisposed()
            If IsDisposed Then
                ' The runtime type name is used, so derived collections report their own name.
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

    End Class
End Namespace
