' Translates IDs read from a serialized stream into the IDs this cube uses, through one dictionary
' per kind of entity, keyed by the stream's record ID. The Create methods register record-to-cube
' pairs as records are loaded, and the Get, Read and TryGet methods look them up later, so a pair
' must be registered before it is looked up. The Read methods take an Int32 from a
' StreamSectionReader and translate it only when hasGuids is set and the value is not -1.
' ClearConversions releases the listed maps once loading no longer needs them.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Partial Public NotInheritable Class Cube
    Implements Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.IWithAppearance3D, IDisposable

#Region "Private Variables"

#Region "Conversion"
    ''' <summary>
    ''' Each Convert map goes from a record ID as stored in the stream (the key) to the matching ID
    ''' in this cube (the value), as filled by the Create methods below.
    ''' </summary>
    Private modelKeys As Dictionary(Of String, Integer)
    Private discplinesConvert As Dictionary(Of Integer, Integer)
    Private phasesConvert As Dictionary(Of Integer, Integer)
    Private locationsConvert As Dictionary(Of Integer, Integer)
    Private technologiesConvert As Dictionary(Of Integer, Integer)
    Private classificationTypesConvert As Dictionary(Of Integer, Integer)
    Private referencePointsConvert As Dictionary(Of Integer, Integer)
    Private instanceIDsConvert As Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Keyed by a Long reference rather than an Int32 record ID, and holds Row objects instead of
    ''' translated IDs.
    ''' </summary>
    Private rowsByReference As Dictionary(Of Long, Belritro.simplebim.Developer.Core.DataCube.DataModel.Row)
    Private propertyKeysConvert As Dictionary(Of Integer, Integer)
    Private assaysConvert As Dictionary(Of Integer, Integer)
#End Region

    ''' <summary>
    ''' Backing value for IsWriteable.
    ''' </summary>
    Private writeable As Boolean
#End Region

#Region "Conversion Methods"
    ''' <summary>
    ''' Indexer lookup, so an unregistered ID raises KeyNotFoundException; this holds for every Get
    ''' method here that indexes a map directly.
    ''' </summary>
    Friend Function GetIdentity(ByVal identityID As Integer) As Integer
        Return Me.instanceIDsConvert(identityID)
    End Function

    Friend Function GetClassification(ByVal classificationID As Integer) As Integer
        Return Me.classificationTypesConvert(classificationID)
    End Function
    ''' <summary>
    ''' Example: with hasGuids set and the map holding 5→12, a stored 5 returns 12, while a stored
    ''' -1 comes back as -1 untranslated. Without hasGuids the raw value is returned as is.
    ''' </summary>
    Friend Function ReadClassificationType(ByVal reader As Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader, ByVal hasGuids As Boolean) As Integer
        Dim classificationID As Integer

        classificationID = reader.ReadInt32
        If hasGuids Then
            If classificationID <> -1 Then
                Return Me.classificationTypesConvert(classificationID)
            End If
        End If
        Return classificationID
    End Function
    Friend Function ReadLocation(ByVal reader As Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader, ByVal hasGuids As Boolean) As Integer
        Dim locationID As Integer

        locationID = reader.ReadInt32
        If hasGuids Then
            If locationID <> -1 Then
                Return Me.locationsConvert(locationID)
            End If
        End If
        Return locationID
    End Function
    Friend Function GetLocation(ByVal locationID As Integer) As Integer
        Return Me.locationsConvert(locationID)
    End Function
    Friend Function GetTechnology(ByVal technologyID As Integer) As Integer
        Return Me.technologiesConvert(technologyID)
    End Function
    Friend Function ReadReferencePoint(ByVal reader As Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader, ByVal hasGuids As Boolean) As Integer
        Dim referencePointID As Integer

        referencePointID = reader.ReadInt32
        If hasGuids Then
            If referencePointID <> -1 Then
                Return Me.referencePointsConvert(referencePointID)
            End If
        End If

        Return referencePointID
    End Function
    Friend Function GetReferencePoint(ByVal referencePointID As Integer) As Integer
        Return Me.referencePointsConvert(referencePointID)
    End Function
    ''' <summary>
    ''' Reverse lookup by linear scan over the whole map, so cost grows with the number of reference
    ''' points. It returns the first record ID whose value matches, or -1 if none does; if two
    ''' records share a value, which one wins follows dictionary enumeration order.
    ''' </summary>
    Friend Function FindReferencePointRecord(ByVal referencePointID As Integer) As Integer
        For Each pair As KeyValuePair(Of Integer, Integer) In Me.referencePointsConvert
            If pair.Value = referencePointID Then
                Return pair.Key
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Non-throwing form of GetReferencePoint; returns False and leaves referencePointID at its
    ''' default when the record is unknown.
    ''' </summary>
    Friend Function TryGetReferencePoint(ByVal recordID As Integer, ByRef referencePointID As Integer) As Boolean
        Return Me.referencePointsConvert.TryGetValue(recordID, referencePointID)
    End Function
    Friend Function GetProperty(ByVal propertyID As Integer) As Integer
        Return Me.propertyKeysConvert(propertyID)
    End Function
    Friend Function GetAssay(ByVal assayID As Integer) As Integer
        Return Me.assaysConvert(assayID)
    End Function
    ''' <summary>
    ''' Translates through assaysConvert, not propertyKeysConvert. Unlike the Read methods it has no
    ''' -1 check, so with hasGuids set a -1 must be registered or the lookup throws.
    ''' </summary>
    Friend Function GetTableProperty(ByVal reader As Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader, ByVal hasGuids As Boolean) As Integer
        If hasGuids Then
            Return Me.assaysConvert(reader.ReadInt32)
        Else
            Return reader.ReadInt32
        End If
    End Function
    ''' <summary>
    ''' Same rule as the reader overload, for an ID already read from the stream.
    ''' </summary>
    Friend Function GetTableProperty(ByVal propertyID As Integer, ByVal hasGuids As Boolean) As Integer
        If hasGuids Then
            Return Me.assaysConvert(propertyID)
        Else
            Return propertyID
        End If
    End Function
    ''' <summary>
    ''' Dictionary.Add raises ArgumentException if the record ID is already registered, so each
    ''' record may be registered only once.
    ''' </summary>
    Friend Sub CreateReferencePointReference(ByVal recordID As Integer, ByVal referencePointID As Integer)
        Me.referencePointsConvert.Add(recordID, referencePointID)
    End Sub
    Friend Sub CreateInstanceReference(ByVal instanceID As Integer, ByVal identityID As Integer)
        Me.instanceIDsConvert.Add(instanceID, identityID)
    End Sub
    Friend Sub CreatePropertyReference(ByVal recordID As Integer, ByVal propertyKey As Integer)
        Me.propertyKeysConvert.Add(recordID, propertyKey)
    End Sub
    Friend Sub CreateAssayReference(ByVal recordID As Integer, ByVal propertyKey As Integer)
        Me.assaysConvert.Add(recordID, propertyKey)
    End Sub
    ''' <summary>
    ''' After this, any Get, Read-with-translation or Create call on these maps throws
    ''' NullReferenceException until they are assigned again.
    ''' </summary>
    Private Sub ClearConversions()
        Me.discplinesConvert = Nothing
        Me.phasesConvert = Nothing
        Me.locationsConvert = Nothing
        Me.classificationTypesConvert = Nothing
        Me.referencePointsConvert = Nothing
        Me.instanceIDsConvert = Nothing
        Me.rowsByReference = Nothing
        Me.propertyKeysConvert = Nothing
        Me.assaysConvert = Nothing
    End Sub
#End Region

#Region "Properties"
    Friend ReadOnly Property IsWriteable As Boolean
        Get
            Return Me.writeable
        End Get
    End Property

    ''' <summary>
    ''' Checks disposal first. The plain And evaluates all four counts, and the result is True only
    ''' when every one of them is zero.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Me.ThrowIfDisposed()
            Return (Me.Models.Count = 0 And Me.Identities.Count = 0 And Me.Classifications.Count = 0 And Me.ReferenceGeometries.Count = 0)
        End Get
    End Property


#End Region


#Region "Methods"
#End Region

#Region "Events"
    Private suppressChangedEvents As Boolean
#End Region


#Region "Private Methods"

#End Region


End Class
