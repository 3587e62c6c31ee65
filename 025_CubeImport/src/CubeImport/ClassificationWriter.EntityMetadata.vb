' Finds or creates the type classification for one IFC instance in the model's cube and writes the
' instance's identifying data onto it as metadata. WriteEntityMetadata reads attributes through
' ReadNamedAttribute and picks one of three keys: a location-based name, the type name, or the
' entity name. It then looks up, and if needed builds, a chain of classifications from the entity
' level down to the name-and-GUID level. TryGetInstanceName walks an aggregate attribute through
' IfcEngine to supply one more metadata value. The caller's identityAndValueList is written as
' numbered entries, but only onto a classification created by this call.
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex

Namespace CubeImport
Partial Friend Class ClassificationWriter
    ''' <summary>
    ''' Finds or creates the type classification for the given instance of entityName in model and fills its
    ''' metadata. The key depends on which attribute columns exist on the entity's table and on
    ''' which values the instance supplies.
    ''' </summary>
    Private Shared Sub WriteEntityMetadata(ByVal instance As Long, ByVal entityName As String, ByVal encoded As Boolean, ByVal model As Model, ByVal identityAndValueList As List(Of AttributeIdentity))
        Dim TypeGUID As String = String.Empty
        Dim TypeName As String = String.Empty
        Dim ApplicationReportedLocation As String = String.Empty
        Dim ApplicationKeyword As String = String.Empty
        Dim ApplicationElementVersion As String = String.Empty
        ' These three flags and cls_valid together decide which key is used. cls_valid False means
        ' the key comes from the entity name. cls_predefined_is_valid True means the key comes
        ' from ApplicationReportedLocation; when it is False, TypeName is used instead.
        Dim cls_predefined_is_valid As Boolean = True
        Dim cls_attributes_valid As Boolean = True
        Dim cls_typename_valid As Boolean = True
        Dim cls_table As Table = Nothing
        Dim cls_mode As Boolean = False
        Dim cls_valid As Boolean = True

        ' With no table for entityName, both flags stay True, so the instance takes the path that reads
        ' both the location and the type name.
        cls_table = model.Tables.Item(Identities.GetEntityIdentityKey(entityName))
        If Not cls_table Is Nothing Then
            If Not cls_table.Columns.Contains(Identities.GetAttributeIdentityKey(entityName, StringResources.StringResources.GetString(17604))) Then cls_attributes_valid = False
            If Not (cls_table.Columns.Contains(Identities.GetAttributeIdentityKey(StringResources.StringResources.GetString(17636), StringResources.StringResources.GetString(17668)))) Then cls_typename_valid = False
        End If

        ' The GUID and keyword are read on every path, because the GUID is part of every
        ' name-and-GUID key below.
        TypeGUID = ReadNamedAttribute(instance, StringResources.StringResources.GetString(17694), encoded)
        ApplicationKeyword = ReadNamedAttribute(instance, StringResources.StringResources.GetString(17706), encoded)

        ' Neither column exists, so the classification is keyed by the entity name entityName rather than
        ' by a type name.
        If cls_attributes_valid = False AndAlso cls_typename_valid = False Then
            ' cls_predefined_is_valid is also cleared here, but the cls_valid False branches below
            ' never read it.
            cls_valid = False
            cls_predefined_is_valid = False
        ElseIf cls_attributes_valid = False AndAlso cls_typename_valid Then
            TypeName = ReadNamedAttribute(instance, StringResources.StringResources.GetString(17732), encoded)
            ' An empty type name falls back to keying by entityName. A non-empty one forces the
            ' TypeName key.
            If String.IsNullOrEmpty(TypeName) Then cls_valid = False Else cls_predefined_is_valid = False
        ElseIf cls_attributes_valid Then
            ' When the attribute column exists but the type-name column does not, nothing is read.
            ' Both strings stay empty and the predefined key is built from the empty
            ' ApplicationReportedLocation.
            If cls_typename_valid Then
                ApplicationReportedLocation = ReadNamedAttribute(instance, StringResources.StringResources.GetString(17758), encoded)
                TypeName = ReadNamedAttribute(instance, StringResources.StringResources.GetString(17790), encoded)
                ' A non-empty location is trimmed at both ends by the resource character sets. It
                ' is then compared in lower case against a resource value; a match switches the
                ' key to TypeName.
                If Not String.IsNullOrEmpty(ApplicationReportedLocation) Then
                    ApplicationReportedLocation = ApplicationReportedLocation.TrimStart(StringResources.StringResources.GetString(17816).ToCharArray())
                    ApplicationReportedLocation = ApplicationReportedLocation.TrimEnd(StringResources.StringResources.GetString(17822).ToCharArray())
                    If ApplicationReportedLocation.ToLower() = StringResources.StringResources.GetString(17828) Then cls_predefined_is_valid = False
                ElseIf Not String.IsNullOrEmpty(TypeName) Then
                    ' With no location but a type name, the location gets a fixed resource value
                    ' and the key switches to TypeName. The location value is therefore never used
                    ' on this path.
                    ApplicationReportedLocation = StringResources.StringResources.GetString(17854)
                    cls_predefined_is_valid = False
                Else
                    ' With neither value present, a fixed resource value becomes the location, and
                    ' the predefined key is built from it.
                    ApplicationReportedLocation = StringResources.StringResources.GetString(17880)
                End If
            End If
        End If

        ' The return value is ignored. If no matching related object has a name,
        ' ApplicationElementVersion stays empty and its metadata item is skipped.
        TryGetInstanceName(instance, encoded, ApplicationElementVersion)

        ' Three lookup levels are used: complexEntityCls is keyed by name and GUID,
        ' simpleEntityCls by name alone, and predefinedTypeEntityCls by the entity name. Each
        ' created classification is parented under the level above it.
        Dim predefinedTypeEntityCls As ClassificationBase = Nothing
        Dim complexEntityCls As ClassificationBase = Nothing
        Dim simpleEntityCls As ClassificationBase = Nothing

        '#Guarda los datos en el modelo
        If cls_valid Then
            ' The first lookup is at the name-and-GUID level. If it finds a classification,
            ' nothing below runs and that classification's metadata is left as it was.
            If cls_predefined_is_valid Then
                complexEntityCls = model.Cube.Classifications.Item(Classifications.GetTypeHierarchyPredefinedTypeNameKey(ApplicationReportedLocation, TypeGUID))
            Else
                complexEntityCls = model.Cube.Classifications.Item(Classifications.GetTypeHierarchyPredefinedTypeNameKey(TypeName, TypeGUID))
            End If
        Else
            complexEntityCls = model.Cube.Classifications.Item(Classifications.GetTypeHierarchyNotPredefinedTypeNameKey(entityName, TypeGUID))
        End If

        If complexEntityCls Is Nothing Then

            If cls_valid Then
                If cls_predefined_is_valid Then
                    ' The name-level classification is looked up with the same name that was used
                    ' for the complex key.
                    simpleEntityCls = model.Cube.Classifications.Item(Classifications.GetTypeHierarchyKey(ApplicationReportedLocation))
                Else
                    simpleEntityCls = model.Cube.Classifications.Item(Classifications.GetTypeHierarchyKey(TypeName))
                End If

                If simpleEntityCls Is Nothing Then
                    ' The name level is missing, so the method falls back to the entity-level
                    ' classification, which must already exist. If it is absent, nothing is
                    ' created and no metadata is written.
                    predefinedTypeEntityCls = model.Cube.Classifications.Item(Classifications.GetTypeHierarchyKey(entityName))
                    If Not predefinedTypeEntityCls Is Nothing Then
                        If cls_predefined_is_valid Then
                            ' On the location path a missing name level is reported as an error,
                            ' and no name-level classification is created. As a result
                            ' complexEntityCls stays Nothing.
                            Belritro.simplebim.Developer.Core.Application.ReportError(StringResources.StringResources.GetString(17904))
                        Else
                            ' On the TypeName path a user-defined name-level classification is
                            ' created under the entity classification. This supplies the parent
                            ' for the next step.
                            simpleEntityCls = Classifications.AddTypeHierarchyUserdefinedClassification(model, TypeName, String.Empty, DirectCast(predefinedTypeEntityCls, SemanticClassification))
                        End If
                    End If
                End If

                If Not simpleEntityCls Is Nothing Then
                    If cls_predefined_is_valid Then
                        ' The new name-and-GUID classification uses the same name and GUID as the
                        ' failed lookup, so a later call for the same pair finds it at the first
                        ' lookup.
                        complexEntityCls = Classifications.AddTypeHierarchyPredefinedTypeTypeNameClassification(model, ApplicationReportedLocation, TypeGUID, String.Empty, DirectCast(simpleEntityCls, SemanticClassification))
                    Else
                        complexEntityCls = Classifications.AddTypeHierarchyPredefinedTypeTypeNameClassification(model, TypeName, TypeGUID, String.Empty, DirectCast(simpleEntityCls, SemanticClassification))
                    End If
                End If
            Else
                predefinedTypeEntityCls = model.Cube.Classifications.Item(Classifications.GetTypeHierarchyKey(entityName))
                If Not predefinedTypeEntityCls Is Nothing Then
                    ' The entity-name path skips the name level, and the new classification hangs
                    ' directly under the entity classification.
                    complexEntityCls = Classifications.AddTypeHierarchyNotPredefinedTypeTypeNameClassification(model, entityName, TypeGUID, String.Empty, DirectCast(predefinedTypeEntityCls, SemanticClassification))
                End If
            End If


            ' This block runs only inside the branch where the first lookup failed, so metadata is
            ' written only to a classification created in this call.
            If Not complexEntityCls Is Nothing Then
                ' Clearing first means the item set afterwards is exactly what this call writes.
                complexEntityCls.Metadata.ClearItems()
                If Not String.IsNullOrEmpty(TypeGUID) Then complexEntityCls.Metadata.SetItem(StringResources.StringResources.GetString(17996), TypeGUID)
                If Not String.IsNullOrEmpty(ApplicationKeyword) Then complexEntityCls.Metadata.SetItem(StringResources.StringResources.GetString(18016), ApplicationKeyword)
                If Not String.IsNullOrEmpty(ApplicationElementVersion.ToString) Then complexEntityCls.Metadata.SetItem(StringResources.StringResources.GetString(18050), ApplicationElementVersion)

                ' kg is a 1-based position that is formatted into every key of one list entry. It
                ' advances even when all of an entry's fields are empty, so the numbers always
                ' match list order. For example, with three entries the second one's keys carry 2,
                ' whether or not the first wrote anything.
                Dim kg As Integer = 1
                For Each identityAndValue In identityAndValueList
                    ' Each field is written only when non-empty, so an entry may produce anywhere
                    ' from zero to seven items.
                    If Not String.IsNullOrEmpty(identityAndValue.IdentityKey2) Then complexEntityCls.Metadata.SetItem(String.Format(StringResources.StringResources.GetString(18070), kg), identityAndValue.IdentityKey2)
                    If Not String.IsNullOrEmpty(identityAndValue.Category) Then complexEntityCls.Metadata.SetItem(String.Format(StringResources.StringResources.GetString(18112), kg), identityAndValue.Category)
                    If Not String.IsNullOrEmpty(identityAndValue.Value) Then complexEntityCls.Metadata.SetItem(String.Format(StringResources.StringResources.GetString(18150), kg), identityAndValue.Value)
                    If Not String.IsNullOrEmpty(identityAndValue.Detail) Then complexEntityCls.Metadata.SetItem(String.Format(StringResources.StringResources.GetString(18190), kg), identityAndValue.Detail)
                    If Not String.IsNullOrEmpty(identityAndValue.IdentityKey1) Then complexEntityCls.Metadata.SetItem(String.Format(StringResources.StringResources.GetString(18236), kg), identityAndValue.IdentityKey1)
                    If Not String.IsNullOrEmpty(identityAndValue.TypeName) Then complexEntityCls.Metadata.SetItem(String.Format(StringResources.StringResources.GetString(18296), kg), identityAndValue.TypeName)
                    If Not String.IsNullOrEmpty(identityAndValue.Origin) Then complexEntityCls.Metadata.SetItem(String.Format(StringResources.StringResources.GetString(18342), kg), identityAndValue.Origin)
                    kg += 1
                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Assigns name only when it returns True. The first related object of the matching class with a
    ''' non-empty name wins.
    ''' </summary>
    Private Shared Function TryGetInstanceName(ByVal instance As Long, ByVal encoded As Boolean, ByRef name As String) As Boolean
        Dim TheClass As Long = 0
        Dim SIObjectTypeObject As Long = 0
        Dim SIObjectTypeObjectAttributesCount As Long = 0
        Dim jj As Long = 0
        Dim relatedObject As Long = 0
        Dim SIObjectType As String = String.Empty

        ' If the attribute cannot be read, the method returns False and leaves name unchanged.
        If IfcEngine.sdaiGetAttrBN(instance, StringResources.StringResources.GetString(18390), IfcEngine.sdaiAGGR, SIObjectTypeObject) = 0 Then Return False

        SIObjectTypeObjectAttributesCount = 0
        jj = 0
        ' A count of zero skips the loop, and the method returns False.
        SIObjectTypeObjectAttributesCount = IfcEngine.sdaiGetMemberCount(SIObjectTypeObject)
        For jj = 0 To SIObjectTypeObjectAttributesCount - 1
            ' relatedObject is reset before each read, so a failed element read leaves 0 and that
            ' element is skipped rather than reusing the previous instance.
            relatedObject = 0
            IfcEngine.engiGetAggrElement(SIObjectTypeObject, jj, IfcEngine.sdaiINSTANCE, relatedObject)
            If relatedObject <> 0 Then
                TheClass = IfcEngine.engiGetInstanceClassInfo(relatedObject)
                ' The engine returns the class name as a pointer to an ANSI string, which is
                ' converted here so it can be compared.
                SIObjectType = AnsiPointerToString(TheClass)
                ' Both sides are upper-cased, so the class match ignores case.
                If SIObjectType.ToUpper() = StringResources.StringResources.GetString(18424).ToUpper() Then
                    Dim SI_Value As Long = 0
                    Dim ObjectCubifierName As String = String.Empty
                    ObjectCubifierName = ReadNamedAttribute(relatedObject, StringResources.StringResources.GetString(18476), encoded)
                    ' A matching object whose name is empty does not end the search; the loop
                    ' moves on to the next element.
                    If Not String.IsNullOrEmpty(ObjectCubifierName) Then
                        name = ObjectCubifierName
                        Return True
                    End If
                End If
            End If
        Next
        ' False here means no element was of the matching class with a non-empty name, and name is
        ' left unchanged.
        Return False
    End Function

End Class
End Namespace
