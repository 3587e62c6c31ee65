' Provides lookup, key-building and setup helpers over DataCube tables, columns and identities.
' The Identities overloads scan an item's identity collection in order and report the first
' SemanticIdentity that IsBelritroIdentity accepts: Get returns it, TryGet wraps Get, and Has
' repeats the same scan. AddOrGetClashTable finds or creates the clash-detection table, adds any
' of its eight columns that are absent, and then sets a 3D appearance override on it. Messages and
' Metadata hold string keys. Metadata.TryGetTypeIdentity uses those keys to pair an instance
' identity with a type identity among a column's identities.
Namespace Belritro.Simplebim.Developer.Core.Libraries.DC
Partial Public Class Identities

    ''' <summary>
    ''' Fills the table name into the IDENTITY_KEY_BELRITRO_TABLE format string with String.Format.
    ''' A Nothing tableName is formatted as an empty string rather than throwing.
    ''' </summary>
    Public Shared Function GetBelritroTableKey(ByVal tableName As String) As String

        GetBelritroTableKey = String.Format(IDENTITY_KEY_BELRITRO_TABLE, tableName)

    End Function

    ''' <summary>
    ''' Returns the first semantic identity on the table that IsBelritroIdentity accepts, or Nothing
    ''' if there is none. The DirectCast throws if Identities is not an ItemIdentityCollection.
    ''' </summary>
    Public Shared Function GetBelritroIdentity(ByVal item As DataCube.DataModel.Table) As DataCube.Identification.SemanticIdentity

        ' The scan follows collection order, so when several identities qualify, the earliest one
        ' wins. An empty collection falls straight through to Nothing.
        For Each iID As DataCube.Identification.IdentityBase In DirectCast(item.Identities, DataCube.Identification.ItemIdentityCollection)
            If TypeOf iID Is DataCube.Identification.SemanticIdentity Then
                ' The CType calls cannot fail, because the TypeOf test has already confirmed the
                ' runtime type.
                If IsBelritroIdentity(CType(iID, DataCube.Identification.SemanticIdentity)) Then
                    Return CType(iID, DataCube.Identification.SemanticIdentity)
                End If
            End If
        Next

        GetBelritroIdentity = Nothing

    End Function

    ''' <summary>
    ''' On False, belritroIdentity keeps whatever value the caller passed in.
    ''' </summary>
    Public Shared Function TryGetBelritroIdentity(ByVal table As DataCube.DataModel.Table, ByRef belritroIdentity As DataCube.Identification.SemanticIdentity) As Boolean

        ' Reuses the scan in GetBelritroIdentity, so both overloads always agree on which identity
        ' is found.
        Dim result As DataCube.Identification.SemanticIdentity = GetBelritroIdentity(table)
        If result IsNot Nothing Then
            belritroIdentity = result
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Uses the same test as GetBelritroIdentity but stops at the first hit without returning the
    ''' identity.
    ''' </summary>
    Public Shared Function HasBelritroIdentity(ByVal item As DataCube.DataModel.Table) As Boolean

        For Each iID As DataCube.Identification.IdentityBase In DirectCast(item.Identities, DataCube.Identification.ItemIdentityCollection)
            If TypeOf iID Is DataCube.Identification.SemanticIdentity Then
                If IsBelritroIdentity(CType(iID, DataCube.Identification.SemanticIdentity)) Then
                    Return True
                End If
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Fills the table name into slot {0} and the column name into slot {1} of the
    ''' IDENTITY_KEY_BELRITRO_COLUMN format.
    ''' </summary>
    Public Shared Function GetBelritroColumnKey(ByVal tableName As String, ByVal columnName As String) As String

        GetBelritroColumnKey = String.Format(IDENTITY_KEY_BELRITRO_COLUMN, tableName, columnName)

    End Function

    ''' <summary>
    ''' Column overload with the same first-match scan as the Table overload. It returns Nothing
    ''' when no identity passes, including when the collection is empty.
    ''' </summary>
    Public Shared Function GetBelritroIdentity(ByVal item As DataCube.DataModel.ColumnBase) As DataCube.Identification.SemanticIdentity

        For Each iID As DataCube.Identification.IdentityBase In DirectCast(item.Identities, DataCube.Identification.ItemIdentityCollection)
            If TypeOf iID Is DataCube.Identification.SemanticIdentity Then
                If IsBelritroIdentity(CType(iID, DataCube.Identification.SemanticIdentity)) Then
                    Return CType(iID, DataCube.Identification.SemanticIdentity)
                End If
            End If
        Next

        GetBelritroIdentity = Nothing

    End Function

    ''' <summary>
    ''' On False, belritroIdentity keeps the caller's value.
    ''' </summary>
    Public Shared Function TryGetBelritroIdentity(ByVal column As DataCube.DataModel.ColumnBase, ByRef belritroIdentity As DataCube.Identification.SemanticIdentity) As Boolean

        ' Reuses the column scan, so TryGet and Get always return the same identity for a column.
        Dim result As DataCube.Identification.SemanticIdentity = GetBelritroIdentity(column)
        If result IsNot Nothing Then
            belritroIdentity = result
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True as soon as one identity qualifies, without casting it out or scanning the rest.
    ''' </summary>
    Public Shared Function HasBelritroIdentity(ByVal item As DataCube.DataModel.ColumnBase) As Boolean

        For Each iID As DataCube.Identification.IdentityBase In DirectCast(item.Identities, DataCube.Identification.ItemIdentityCollection)
            If TypeOf iID Is DataCube.Identification.SemanticIdentity Then
                If IsBelritroIdentity(CType(iID, DataCube.Identification.SemanticIdentity)) Then
                    Return True
                End If
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Safe to call repeatedly for the table and its columns. Each piece is looked up by name first
    ''' and added only if missing, so an existing column is kept as it is even if its type differs
    ''' from the one this code would create.
    ''' </summary>
    Public Shared Function AddOrGetClashTable(ByVal model As DataCube.DataModel.Model) As DataCube.DataModel.Table

        Const TABLE_CLASHDETECTION_NAME As String = "C_TABLE_CLASH_DETECTION"
        Const COLUMN_CLASHDETECTION_ID As String = "C_C_TABLE_CLASH_DETECTION_ID"
        Const COLUMN_CLASHDETECTION_REP_OID As String = "C_C_TABLE_CLASH_DETECTION_OID_REP"
        Const COLUMN_CLASHDETECTION_SOURCE_NAME As String = "C_C_TABLE_CLASH_DETECTION_SOURCE_NAME"
        Const COLUMN_CLASHDETECTION_SOURCE_OID As String = "C_C_TABLE_CLASH_DETECTION_OID_SOURCE"
        Const COLUMN_CLASHDETECTION_TARGET_NAME As String = "C_C_TABLE_CLASH_DETECTION_TARGET_NAME"
        Const COLUMN_CLASHDETECTION_TARGET_OID As String = "C_C_TABLE_CLASH_DETECTION_OID_TARGET"
        Const COLUMN_CLASHDETECTION_ANLAYTIC_OBB As String = "C_C_TABLE_CLASH_DETECTION_OBB"
        Const COLUMN_CLASHDETECTION_OVERLAP As String = "C_C_TABLE_CLASH_DETECTION_OVERLAP"

        ' Seeds the return variable before it is passed ByRef to TryGetTable. col only receives
        ' the TryGetColumn outputs and is never read afterwards.
        AddOrGetClashTable = Nothing
        Dim col As DataCube.DataModel.ColumnBase = Nothing

        ' When TryGetTable succeeds, it writes the found table into the function's return
        ' variable, so the later column checks work on the existing table.
        If Not model.Tables.TryGetTable(TABLE_CLASHDETECTION_NAME, AddOrGetClashTable) Then
            AddOrGetClashTable = model.Tables.Add(GetIdentity(TABLE_CLASHDETECTION_NAME, model.Cube))
        End If

        If Not AddOrGetClashTable.TryGetColumn(COLUMN_CLASHDETECTION_ID, col) Then
            AddOrGetClashTable.Columns.Add(GetIdentity(COLUMN_CLASHDETECTION_ID, model.Cube), DataCube.DataModel.Columns.ColumnType.String)
        End If

        If Not AddOrGetClashTable.TryGetColumn(COLUMN_CLASHDETECTION_SOURCE_NAME, col) Then
            AddOrGetClashTable.Columns.Add(GetIdentity(COLUMN_CLASHDETECTION_SOURCE_NAME, model.Cube), DataCube.DataModel.Columns.ColumnType.String)
        End If

        If Not AddOrGetClashTable.TryGetColumn(COLUMN_CLASHDETECTION_REP_OID, col) Then
            ' This is the only column created as Integer and the only one given an aggregation
            ' (Count). All the other columns are String, except the overlap column.
            AddOrGetClashTable.Columns.Add(GetIdentity(COLUMN_CLASHDETECTION_REP_OID, model.Cube), DataCube.DataModel.Columns.ColumnType.Integer, DataCube.AggregationType.Count)
        End If

        If Not AddOrGetClashTable.TryGetColumn(COLUMN_CLASHDETECTION_SOURCE_OID, col) Then
            AddOrGetClashTable.Columns.Add(GetIdentity(COLUMN_CLASHDETECTION_SOURCE_OID, model.Cube), DataCube.DataModel.Columns.ColumnType.String)
        End If

        If Not AddOrGetClashTable.TryGetColumn(COLUMN_CLASHDETECTION_TARGET_NAME, col) Then
            AddOrGetClashTable.Columns.Add(GetIdentity(COLUMN_CLASHDETECTION_TARGET_NAME, model.Cube), DataCube.DataModel.Columns.ColumnType.String)
        End If

        If Not AddOrGetClashTable.TryGetColumn(COLUMN_CLASHDETECTION_TARGET_OID, col) Then
            AddOrGetClashTable.Columns.Add(GetIdentity(COLUMN_CLASHDETECTION_TARGET_OID, model.Cube), DataCube.DataModel.Columns.ColumnType.String)
        End If

        If Not AddOrGetClashTable.TryGetColumn(COLUMN_CLASHDETECTION_ANLAYTIC_OBB, col) Then
            AddOrGetClashTable.Columns.Add(GetIdentity(COLUMN_CLASHDETECTION_ANLAYTIC_OBB, model.Cube), DataCube.DataModel.Columns.ColumnType.String)
        End If

        If Not AddOrGetClashTable.TryGetColumn(COLUMN_CLASHDETECTION_OVERLAP, col) Then
            ' The overlap column is created from a unit type (Volume) rather than a column type,
            ' through a different Columns.Add overload.
            AddOrGetClashTable.Columns.Add(GetIdentity(COLUMN_CLASHDETECTION_OVERLAP, model.Cube), Core.Units.UnitType.Volume)
        End If

        ' Runs on every call, including when the table already existed, so Appearances3D.Add is
        ' invoked once per call with the table name and the three numeric arguments.
        Dim thisAppearance3D As DataCube.ReferenceGeometry.Appearance3D = model.Cube.Appearances3D.Add(TABLE_CLASHDETECTION_NAME, 255, 165, 0)
        ' Must follow the Add, because the override is set to the key of the appearance that was
        ' just returned.
        AddOrGetClashTable.SetAppearance3DOverride(thisAppearance3D.Key)

    End Function

End Class

''' <summary>
''' Holds message key strings. The private constructor means it is used only through its constants.
''' </summary>
Public Class Messages

    Public Const MSGKEY_TAKE_SNAPSHOT_3D As String = "TAKE_SNAPSHOT_3D"

    Private Sub New()
    End Sub

End Class

Partial Public Class Metadata

    ''' <summary>
    ''' Constants prefixed KEY_ are names looked up in identity Metadata; TryGetTypeIdentity below
    ''' reads several of them. Some KEY_ and VALUE_ constants share the same text, such as
    ''' KEY_TYPEOBJECT and VALUE_TYPEOBJECT, so a match on the text alone does not tell which role
    ''' the string plays.
    ''' </summary>
    Public Const KEY_INSTANCEOBJECT As String = "INSTANCEOBJECT"
    Public Const KEY_INSTANCEOBJECTKEY As String = "INSTANCEOBJECTKEY"
    Public Const KEY_TYPESYSTEM As String = "TYPESYSTEM"
    Public Const KEY_TYPEOBJECT As String = "TYPEOBJECT"
    Public Const KEY_TYPEOBJECTKEY As String = "TYPEOBJECTKEY"
    Public Const KEY_PREDEFINEDTYPE As String = "PREDEFINEDTYPE"
    Public Const KEY_USERDEFINEDTYPE As String = "USERDEFINEDTYPE"
    Public Const KEY_NOGROUPS As String = "NOGROUPS"
    Public Const KEY_FILENAME_INTERNAL As String = "FILENAME_INTERNAL"
    Public Const KEY_SOURCE_IFC2X3 As String = "SOURCEIFC2X3"
    Public Const KEY_SOURCE_IFC4 As String = "SOURCEIFC4"
    Public Const KEY_TABLES_IFC2X3 As String = "TABLESIFC2X3"
    Public Const KEY_TABLES_IFC4 As String = "TABLESIFC4"
    Public Const KEY_FLAT_IDENTITY As String = "FLATIDENTITY"
    Public Const KEY_SOURCE As String = "SOURCE"
    Public Const KEY_DIRECTATTRIBUTE As String = "DIRECTATTRIBUTE"
    Public Const KEY_PROPERTYSET As String = "PROPERTYSET"
    Public Const KEY_PROPERTY As String = "PROPERTY"
    Public Const KEY_TYPENAME As String = "TYPENAME"
    Public Const KEY_COLUMNTYPE As String = "COLUMNTYPE"
    Public Const KEY_ISTYPEOBJECT As String = "ISTYPEOBJECT"
    Public Const KEY_ELEMENTQUANTITYNAME As String = "ELEMENTQUANTITYNAME"
    Public Const KEY_QUANTITYNAME As String = "QUANTITYNAME"
    Public Const KEY_QUANTITYTYPE As String = "QUANTITYTYPE"
    Public Const KEY_MATERIALOBJECT As String = "MATERIALOBJECT"
    Public Const KEY_MATERIALATTRIBUTE As String = "MATERIALATTRIBUTE"
    Public Const KEY_CLASSIFICATIONATTRIBUTE As String = "CLASSIFICATIONATTRIBUTE"
    Public Const KEY_CLASSIFICATIONNAME As String = "CLASSIFICATIONNAME"
    Public Const KEY_CLASSIFICATIONREFOBJNAME As String = "CLASSIFICATIONREFOBJNAME"
    Public Const KEY_IFCCLASSIFICATIONSOURCE As String = "IFCCLASSIFICATIONSOURCE"
    Public Const KEY_IFCCLASSIFICATIONEDITION As String = "IFCCLASSIFICATIONEDITION"
    Public Const KEY_IFCCLASSIFICATIONNAME As String = "IFCCLASSIFICATIONNAME"
    Public Const KEY_JUMPRELOBJECT As String = "JUMPRELOBJECT"
    Public Const KEY_JUMPATTROBJECT As String = "JUMPATTROBJECT"
    Public Const KEY_JUMPATTR As String = "JUMPATTR"
    Public Const KEY_TYPEATTRIBUTE As String = "TYPEATTRIBUTE"
    Public Const KEY_DIRECTTYPENAME As String = "DIRECTTYPENAME"
    Public Const KEY_IFC2X3_GROUP As String = "IFC2X3GROUP"
    Public Const KEY_IFC2X3_TYPE As String = "IFC2X3TYPE"
    Public Const KEY_IFC2X3_TYPE_PREDEFINED As String = "IFC2X3TYPEPREDEFINED"
    Public Const KEY_IFC4_GROUP As String = "IFC4GROUP"
    Public Const KEY_IFC4_TYPE As String = "IFC4TYPE"
    Public Const KEY_IFC4_TYPE_PREDEFINED As String = "IFC4TYPEPREDEFINED"
    Public Const KEY_IDENTIFIER As String = "IDENTIFIER"
    Public Const KEY_UNITKEY As String = "UNITKEY"
    Public Const KEY_ENTITYNAME As String = "ENTITYNAME"
    Public Const KEY_ATTRIBUTENAME As String = "ATTRIBUTENAME"
    Public Const KEY_ADDED_FROM_TOOL As String = "ADDED_FROM_TOOL"
    Public Const VALUE_DIRECT As String = "DIRECT"
    Public Const VALUE_FOREIGN As String = "FOREIGN"
    Public Const VALUE_PROPERTYSET As String = "PROPERTYSET"
    Public Const VALUE_ELEMENTQUANTITY As String = "ELEMENTQUANTITY"
    Public Const VALUE_UNIT As String = "UNIT"
    Public Const VALUE_ACTORORGANIZATION As String = "ACTORORG"
    Public Const VALUE_MATERIAL As String = "MATERIAL"
    Public Const VALUE_CLASSIFICATIONREFERENCE As String = "CLASSIFICATIONREFERENCE"
    Public Const VALUE_PROFILE As String = "PROFILE"
    Public Const VALUE_ADDRESS As String = "ADDRESS"
    Public Const VALUE_ACTORPERSON As String = "ACTORPERSON"
    Public Const VALUE_SPECIALPROPERTYSET As String = "SPECIALPROPERTYSET"
    Public Const VALUE_SYSTEMNAME As String = "SYSTEMNAME"
    Public Const VALUE_STRING As String = "STRING"
    Public Const VALUE_BOOLEAN As String = "BOOLEAN"
    Public Const VALUE_TYPEOBJECT As String = "TYPEOBJECT"
    Public Const VALUE_LAYERASSIGNMENT As String = "LAYERASSIGNMENT"

    ''' <summary>
    ''' Private constructor: the class is used only through its constants and shared function.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Picks exactly one matching strategy from the instance's metadata, in priority order: object
    ''' key, then the type system and type object pair, then the IFC2x3 group and type pair. Only
    ''' the chosen strategy's loop runs. For example, if the instance has INSTANCEOBJECTKEY "A" and
    ''' also a TYPESYSTEM/TYPEOBJECT pair, but no column identity has TYPEOBJECTKEY "A", the result
    ''' is False and the pair is never tried. On False, typeIdentity keeps the caller's value.
    ''' </summary>
    Public Shared Function TryGetTypeIdentity(ByVal column As DataCube.DataModel.ColumnBase, ByVal instanceIdentity As DataCube.Identification.IdentityBase, ByRef typeIdentity As DataCube.Identification.IdentityBase) As Boolean

        Dim instanceObjectKey As String = String.Empty
        Dim currentTypeObjectKey As String = String.Empty

        Dim instanceTSKey As String = String.Empty
        Dim instanceTOKey As String = String.Empty
        Dim currentTSKey As String = String.Empty
        Dim currentTOKey As String = String.Empty

        Dim instanceIfc2x3Key As String = String.Empty
        Dim instanceIfc2x3TypeKey As String = String.Empty
        Dim currentIfc2x3TypeKey As String = String.Empty

        ' The instance's INSTANCEOBJECTKEY value is compared against each candidate's
        ' TYPEOBJECTKEY value, not against a key of the same name.
        If instanceIdentity.Metadata.TryGetValue(KEY_INSTANCEOBJECTKEY, instanceObjectKey) Then

            For Each iID As DataCube.Identification.IdentityBase In DirectCast(column.Identities, DataCube.Identification.ItemIdentityCollection)
                ' Declared inside the loop, so each candidate starts from an empty value and
                ' cannot inherit a previous candidate's key.
                Dim candidateObjextKey As String = String.Empty
                If iID.Metadata.TryGetValue(KEY_TYPEOBJECTKEY, candidateObjextKey) Then
                    If instanceObjectKey = candidateObjextKey Then
                        typeIdentity = iID
                        Return True
                    End If
                End If
            Next

        ElseIf instanceIdentity.Metadata.TryGetValue(KEY_TYPESYSTEM, instanceTSKey) AndAlso instanceIdentity.Metadata.TryGetValue(KEY_TYPEOBJECT, instanceTOKey) Then

            For Each iID As DataCube.Identification.IdentityBase In DirectCast(column.Identities, DataCube.Identification.ItemIdentityCollection)
                ' Both values must be present on the candidate, and both must equal the instance's
                ' values, before it counts as the type identity. The first such candidate in
                ' collection order is returned.
                If iID.Metadata.TryGetValue(KEY_TYPESYSTEM, currentTSKey) AndAlso iID.Metadata.TryGetValue(KEY_TYPEOBJECT, currentTOKey) Then
                    If instanceTSKey = currentTSKey AndAlso instanceTOKey = currentTOKey Then
                        typeIdentity = iID
                        Return True
                    End If
                End If
            Next

        ElseIf instanceIdentity.Metadata.TryGetValue(KEY_IFC2X3_GROUP, instanceIfc2x3Key) AndAlso instanceIdentity.Metadata.TryGetValue(KEY_IFC2X3_TYPE, instanceIfc2x3TypeKey) Then

            For Each iID As DataCube.Identification.IdentityBase In DirectCast(column.Identities, DataCube.Identification.ItemIdentityCollection)
                ' currentTypeObjectKey is reused here to hold the candidate's IFC2x3 group value.
                If iID.Metadata.TryGetValue(KEY_IFC2X3_GROUP, currentTypeObjectKey) AndAlso iID.Metadata.TryGetValue(KEY_IFC2X3_TYPE, currentIfc2x3TypeKey) Then
                    If instanceIfc2x3Key = currentTypeObjectKey AndAlso instanceIfc2x3TypeKey = currentIfc2x3TypeKey Then
                        typeIdentity = iID
                        Return True
                    End If
                End If
            Next

        End If

        ' Reached when the instance carries none of the three key sets, or when the chosen
        ' strategy found no matching identity on the column.
        Return False

    End Function

End Class

End Namespace
