Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
    ''' <summary>
    ''' Die Collection verwaltet die Daten mit simplebim "Cubes".
    ''' </summary>
    Public NotInheritable Class CubeModelCollection
        Inherits ChainedKeyedCollection(Of ModelKey, Model)

        Private _cube As Cube
        Private _isDisposed As Boolean

#Region "Constructor"

        ''' <summary>
        ''' Initialisiert eine neue Instanz der Klasse "CubeModelCollection".
        ''' </summary>
        ''' <param name="parent">Der übergeordnete Cube.</param>
        Friend Sub New(parent As Cube)
            MyBase.New()

            _cube = parent

        End Sub 'New

#End Region 'Constructor

#Region "Methods"

        ''' <summary>
        ''' Gibt den Schlüssel für das angegebene Model zurück.
        ''' </summary>
        ''' <param name="item">Das Model, dessen Schlüssel abgerufen werden soll.</param>
        Protected Overrides Function GetKeyForItem(item As Model) As ModelKey

            Return item.Key

        End Function 'GetKeyForItem

        ''' <summary>
        ''' Liest das Model aus einem angeforderten Abschnitt.
        ''' </summary>
        ''' <param name="sectionReader">Der Abschnittleser.</param>
        ''' <param name="readCubes">Angabe, ob die Cubes eingelesen werden sollen oder nur die Gerüstdaten</param>
        ''' <param name="layer">Die zurückzugebende Definitionsebene.</param>
        Friend Sub ReadItems(sectionReader As StreamSectionReader, readCubes As Boolean, analyseValues As Boolean, layer As ICubeModelLayer)
            ' The count comes first, just as WriteItems writes it. Each model then reads its own
            ' data from the stream in turn, so the read order must match the write order. A zero
            ' or negative count loads nothing.
            Dim itemCount As Integer = sectionReader.ReadInt32()
            For index As Integer = 1 To itemCount
                Dim item As New Model(_cube, sectionReader, True, readCubes, analyseValues, layer)
                InsertItem(item)
            Next
        End Sub

        ''' <summary>
        ''' Schreibt die Anzahl und die Models in den angegebenen Abschnitt.
        ''' </summary>
        Friend Sub WriteItems(sectionWriter As StreamSectionWriter, modelsToWrite As ModelCollection)
            ' When a subset is given, only that subset is written; otherwise all models of this
            ' collection are. In both cases the count comes before the models, which ReadItems
            ' relies on.
            If modelsToWrite IsNot Nothing Then
                sectionWriter.WriteInt32(modelsToWrite.Count)
                For Each entry In modelsToWrite
                    entry.WriteToStream(sectionWriter)
                Next
            Else
                sectionWriter.WriteInt32(Count)
                For Each item As Model In Me
                    item.WriteToStream(sectionWriter)
                Next
            End If
        End Sub

#Region "Pool"

        ''' <summary>
        ''' Fügt dem Cube ein neues Model hinzu.
        ''' </summary>
        Public Function Add() As Model

            Dim newModel As Model = New Model(_cube)
            InsertItem(newModel)
            ' This step runs after the model is inserted, using the key the new model was given.
            _cube.removeFromEntityMapping(newModel.Key)
            Return newModel

        End Function

        Private Sub InsertItem(item As Model)
            MyBase.Add(item)
        End Sub 'InsertItem

        ''' <summary>
        ''' Entfernt das Model.
        ''' </summary>
        ''' <param name="key">Der Schlüssel des zu entfernenden Model.</param>
        ''' <returns>
        '''   <c>true</c> wenn der Schlüssel in so einen Eintrag existiert; andernfalls <c>FALSE</c>
        ''' </returns>
        Public Shadows Function Remove(key As Belritro.simplebim.Developer.Core.DataCube.Identification.ModelKey) As Boolean

            Dim entry As Model
            ' An unknown key returns False without throwing. A found model is only disposed here;
            ' this method does not remove it from the collection itself.
            If Me.Contains(key) Then
                entry = Me(key)
                entry.Dispose()
                Return True
            Else
                Return False
            End If

        End Function 'Remove

        ''' <summary>
        ''' Entfernt einen Model-Eintrag.
        ''' </summary>
        ''' <param name="item">Der zu entfernende Model-Eintrag.</param>
        Friend Shadows Sub RemoveItem(item As Model)
            MyBase.Remove(item.Key)
        End Sub 'RemoveItem

        ''' <summary>
        ''' Entfernt alle Elemente der Collection.
        ''' </summary>
        Public Shadows Sub Clear()

            CheckDisposed()
            ' The models are copied into a list first, so the collection is not being enumerated
            ' while disposing them may change it.
            Dim items As New List(Of Model)
            For Each item In Me
                items.Add(item)
            Next
            For Each item In items
                item.Dispose()
            Next

        End Sub 'Clear

#End Region

#End Region 'Methods


#Region "Dispose Pattern"

        ''' <summary>
        ''' Dispose internes Model
        ''' </summary>
        Friend Sub DisposeInner()

            If Not IsDisposed Then
                ' Clear must run before the disposed flag is set, because it calls CheckDisposed
                ' and would throw afterwards. A second call to DisposeInner does nothing.
                Clear()
                _cube = Nothing
                _isDisposed = True
            End If

        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

        Private Sub CheckDisposed()
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

#End Region 'Dispose Pattern

    End Class 'CubeModelCollection
End Namespace
