Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Partial Public NotInheritable Class Cube
    Implements ReferenceGeometry.IWithAppearance3D
    Implements IDisposable

#Region "Strings"

    ''' <summary>
    ''' Vymění celočíselné klíče za řetězcové hodnoty.
    ''' </summary>
    Private _stringKeys As Dictionary(Of Integer, String)

    ''' <summary>
    ''' Inicializuje řetězce.
    ''' </summary>
    Private Sub InitStrings()
        ' One table for the cube's life: string cells of memory-stream tables keep their key in it
        ' (RowCellCollection.AddStringsAndDates.vb), so keys are never given out anew.
        If _strings IsNot Nothing Then Return
        _strings = New Dictionary(Of String, Integer)
        _stringKeys = New Dictionary(Of Integer, String)
    End Sub

    ''' <summary>The string table of the stream being read (its keys), which ReadCachedString reads through.</summary>
    Private _streamStringKeys As Dictionary(Of Integer, String)

    Friend Function GetStreamStringValue(a As Integer) As String
        If a = -1 Then Return String.Empty
        Return _streamStringKeys(a)
    End Function

    ''' <summary>
    ''' Načte řetězce.
    ''' </summary>
    ''' <param name="a">Reader.</param>
    Private Sub ReadStrings(a As StreamSectionReader)
        Dim key As Integer
        Dim value As String

        _streamStringKeys = New Dictionary(Of Integer, String)
        ReadHead(a, CubeStreamObjectType.Strings.ToString)

        'načíst řetězce
        For i = 1 To a.ReadInt32
            ' A count of zero read by the loop gives an empty table.
            key = a.ReadInt32
            value = a.ReadString
            ' A duplicate key in the stream throws ArgumentException.
            _streamStringKeys.Add(key, value)
            ' The cube's own table gets the text too (same keys in a new cube, new ones when merging).
            GetStringKey(value)
        Next
    End Sub

    ''' <summary>
    ''' Writes the string table (the keys GetStringKey gave out) as a section of its own; ReadStrings reads it.
    ''' </summary>
    Private Sub WriteStrings(writer As BinaryWriter)
        Dim section As New StreamSectionWriter(CByte(CubeStreamObjectType.Strings), Me, writer)
        section.WriteInt32(_strings.Count)
        For Each item As KeyValuePair(Of String, Integer) In _strings
            section.WriteInt32(item.Value)
            section.WriteString(item.Key)
        Next
        section.Close()
    End Sub

    ''' <summary>
    ''' Uvolní řetězce.
    ''' </summary>
    Private Sub ReleaseStrings()
        ' After release, GetStringKey and GetStringValue fail until the tables are rebuilt.
        _strings = Nothing
        _stringKeys = Nothing
    End Sub

    ''' <summary>
    ''' Získá klíč podle hodnoty.
    ''' </summary>
    ''' <param name="a">Hodnota.</param>
    ''' <returns>Klíč.</returns>
    Friend Function GetStringKey(a As String) As Integer
        ' Nothing and an empty string both map to -1, and GetStringValue turns -1 back into
        ' String.Empty, so a Nothing value comes back empty after a round trip.
        If Not String.IsNullOrEmpty(a) Then
            'regulérní klíč
            InitStrings()

            If _strings.TryGetValue(a, GetStringKey) = False Then
                'klíč neexistuje: přidat klíč

                Call _strings.Add(a, _strings.Count)
                ' The key is the count before the add, so keys run 0, 1, 2 in first-seen order.
                ' With "a" and then "b" added, "b" gets key 1, and asking for "a" again returns 0
                ' without adding anything.
                GetStringKey = _strings.Count - 1
                _stringKeys.Add(GetStringKey, a)
            End If
        Else
            'nullstring

            Return -1
        End If
    End Function

    ''' <summary>
    ''' Získá hodnotu podle klíče.
    ''' </summary>
    ''' <param name="a">Klíč.</param>
    ''' <returns>Hodnota.</returns>
    Friend Function GetStringValue(a As Integer) As String
        If a = -1 Then
            Return String.Empty
        Else
            ' Throws KeyNotFoundException for a key GetStringKey never gave out.
            Return _stringKeys(a)
        End If
    End Function

#End Region 'Strings

    Friend _streamIdentificationSources As Dictionary(Of Integer, Integer)
    Friend _streamIdentities As Dictionary(Of Integer, Integer)
    Friend _streamClassifications As Dictionary(Of Integer, Integer)
    Private _streamReferenceGeometries As Dictionary(Of Integer, Integer)
    Private _elementRefs As Dictionary(Of Integer, Integer)
    Private _blockDefRefs As Dictionary(Of Integer, Integer)
    Private _streamProfileRefs As Dictionary(Of Integer, Integer)
    Private _streamProfileBlockDefRefs As Dictionary(Of Long, DataModel.Row)
    Private _streamModels As Dictionary(Of Integer, Integer)
    Private _streamCoordinateSystems As Dictionary(Of Integer, Integer)
    Private _mergedFlag As Boolean
    Private _mergeSkipped As Boolean


    ''' <summary>
    ''' Převede klíč identity ze streamu na klíč identity v datacube.
    ''' </summary>
    ''' <param name="a">Klíč identity ve streamu.</param>
    ''' <returns>Klíč identity v datacube.</returns>
    Friend Function GetIdentityKey(a As Integer) As Integer
        ' Valid only after the Identities section has been merged. An unknown stream key throws
        ' KeyNotFoundException.
        Return _streamIdentities(a)
    End Function

End Class
