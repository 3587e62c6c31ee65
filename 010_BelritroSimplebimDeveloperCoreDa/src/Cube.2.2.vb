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
        ' Only the value-to-key map is built for writing; the key-to-value map is built solely by
        ' ReadStrings.
        _strings = New Dictionary(Of String, Integer)
    End Sub

    ''' <summary>
    ''' Načte řetězce.
    ''' </summary>
    ''' <param name="a">Reader.</param>
    Private Sub ReadStrings(a As StreamSectionReader)
        Dim key As Integer
        Dim value As String

        _stringKeys = New Dictionary(Of Integer, String)
        a.BeginReadSubsection(StreamSection.Strings.ToString)

        'načíst řetězce
        For i = 1 To a.ReadInt32
            ' A count of zero read by the loop gives an empty table.
            key = a.ReadInt32
            value = CStr(a.ReadObject)
            ' A duplicate key in the stream throws ArgumentException.
            _stringKeys.Add(key, value)
        Next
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

            If _strings.TryGetValue(a, GetStringKey) = False Then
                'klíč neexistuje: přidat klíč

                Call _strings.Add(a, _strings.Count)
                ' The key is the count before the add, so keys run 0, 1, 2 in first-seen order.
                ' With "a" and then "b" added, "b" gets key 1, and asking for "a" again returns 0
                ' without adding anything.
                GetStringKey = _strings.Count - 1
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
            ' Throws KeyNotFoundException for a key missing from the stream's table. It only works
            ' after ReadStrings has filled _stringKeys.
            Return _stringKeys(a)
        End If
    End Function

#End Region 'Strings

    Private _streamIdentificationSources As Dictionary(Of Integer, Integer)
    Private _streamIdentities As Dictionary(Of Integer, Integer)
    Private _streamClassifications As Dictionary(Of Integer, Integer)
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
    ''' Zapíše datacube do streamu.
    ''' </summary>
    ''' <param name="fileName">Soubor streamu nebo prázdný řetězec pro dočasný soubor.</param>
    ''' <param name="models">Zapisované modely nebo <c>Nothing</c> pro všechny modely.</param>
    ''' <returns>Stream s datacube.</returns>
    Public Function GetStream(fileName As String, models As ModelCollection) As FileStream
        Dim modelsWithSheets As List(Of Model)
        Dim stream As FileStream
        Dim writer, infoWriter As StreamSectionWriter
        Dim path As String
        Dim binaryWriter As BinaryWriter

        Call CommitPendingChanges()
        Call Me.Cache.Items.Clear()
        ' A new table is created for each stream, so keys start at 0 every time.
        Call InitStrings()

        ' Nothing or an empty name selects a temporary file.
        If String.IsNullOrEmpty(fileName) Then
            path = GetTempFile(Nothing)
        Else
            path = fileName
        End If

        ' CreateNew throws IOException if the file already exists. The stream is returned open and
        ' positioned after the last byte written, and the caller owns it.
        stream = New FileStream(path, FileMode.CreateNew, FileAccess.ReadWrite)
        binaryWriter = New BinaryWriter(stream)

        'zapsat datacubeinfo
        writer = New StreamSectionWriter(CByte(StreamSection.DataCubeInfo), Me, binaryWriter)
        Call writer.WriteObject("")
        infoWriter = New StreamSectionWriter(CByte(StreamSection.Properties), writer)
        Call Me.Info.SetValue("", "")
        Call Me.Info.SetValue("", Now)
        Call Me.Info.SetValue("", Reflection.Assembly.GetExecutingAssembly().FullName)
        Call Me.Info.SetValue("", Reflection.Assembly.GetExecutingAssembly().ImageRuntimeVersion)
        Call Me.Info.Write(infoWriter, False)
        Call infoWriter.Close()
        Call writer.Close()

        'zapsat objekty
        writer = New StreamSectionWriter(CByte(StreamSection.IdentificationSources), Me, binaryWriter)
        Call Me.IdentificationSources.Write(writer, models)
        Call writer.Close()

        writer = New StreamSectionWriter(CByte(StreamSection.Identities), Me, binaryWriter)
        Call Me.Identities.Write(writer, models)
        Call writer.Close()

        writer = New StreamSectionWriter(CByte(StreamSection.Classifications), Me, binaryWriter)
        Call Me.Classifications.Write(writer, models)
        Call writer.Close()

        writer = New StreamSectionWriter(CByte(StreamSection.Layers), Me, binaryWriter)
        Call Me.Layers.Write(writer, models)
        Call writer.Close()

        writer = New StreamSectionWriter(CByte(StreamSection.ReferenceGeometries), Me, binaryWriter)
        Call Me.ReferenceGeometries.Write(writer, models)
        Call writer.Close()

        writer = New StreamSectionWriter(CByte(StreamSection.Models), Me, binaryWriter)
        Call Me.Models.Write(writer, models)
        Call writer.Close()

        'zapsat stránky
        modelsWithSheets = New List(Of Model)
        ' Nothing means all models. The section writers above receive Nothing directly, but the
        ' sheet step needs a concrete collection to enumerate.
        If models Is Nothing Then models = New ModelCollection(Me.Models)

        For Each model In models
            ' A model with views but no sheets is still included.
            If model.Sheets.Count > 0 OrElse model.Views.Count > 0 Then
                modelsWithSheets.Add(model)
            End If
        Next

        ' When no model qualifies, the Sheets section is left out entirely and the merge simply
        ' never meets it.
        If modelsWithSheets.Count > 0 Then
            writer = New StreamSectionWriter(CByte(StreamSection.Sheets), Me, binaryWriter)
            Call writer.Write(modelsWithSheets.Count)
            For Each model In modelsWithSheets
                Call model.WriteSheets(writer)
            Next
            Call writer.Close()
        End If

        'zapsat řetězce
        Call WriteStrings(binaryWriter)
        Call binaryWriter.Write(0)
        Call ReleaseStrings()

        Return stream
    End Function

    ''' <summary>
    ''' Importuje stream a sloučí s datacube.
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <param name="modelViewLoader">Loadér dohledaný pro Model a pro View.</param>
    ''' <param name="validateReferencesInStream">Určuje, zda se mají napřed validovat reference objektů definované ve streamu.
    ''' Opačná validace je vždy prováděna.</param>
    ''' <param name="dropInvalidReferencesInStream">Určuje, zda se mají odstranit nevalidní reference objektů definované ve streamu, 
    ''' aniž by byly vyvoleny chybové zprávy.</param>
    Public Sub MergeStream(stream As FileStream, modelViewLoader As IModelViewLoader, validateReferencesInStream As Boolean, dropInvalidReferencesInStream As Boolean)
        MergeStream(stream, modelViewLoader, validateReferencesInStream, dropInvalidReferencesInStream, Nothing)
    End Sub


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
