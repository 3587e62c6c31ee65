' Turns template instructions for row views and row groups into command objects appended to a
' caller-owned list, and supplies shared parsing and object-class lookup helpers for the template
' engine. The Process and Replace methods pick target rows (all in-scope rows of a table, a given
' row set, or rows matched through a column) and append SetRowViewAppearance or classification
' commands; nothing is executed here. The Shared Parse helpers turn template text into nullable
' numbers, an inverted percentage or a three-valued logical. The TryFindObjectClassIdentity
' overloads resolve object-class text against a model, a table or an in-scope view. When
' EntityNameReplacer is active, the model and view forms try an IFC4 name mapping first and then
' fall back to name scans. GetResultKeys uses the table form to expand "all" into source keys.
Imports Belritro.Simplebim.Developer.Core.Math
Imports Infragistics.Documents.Excel
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Ordering
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Builders

Partial Public Class TemplateEngine

    ''' <summary>
    ''' Caches whether Double.TryParse reads "1.1" as a decimal under the current culture, so the check
    ''' runs on the first parse rather than on every call. Nothing means not yet tested.
    ''' </summary>
    Private Shared _dotIsDecimalSeparator As Boolean?

    ''' <summary>
    ''' Copies the table view's in-scope rows into a new collection and passes it read-only to
    ''' IncludeExcludeRowViewsHelper, which decides from value which of the three classifications
    ''' each row gets.
    ''' </summary>
    Private Sub ProcessSetRowViewClassification(ByVal value As LogicalType, ByVal trueClassification As Identification.ClassificationBase, ByVal falseClassification As Identification.ClassificationBase, ByVal unknownClassification As Identification.ClassificationBase, ByVal includeExclude As Common.IncludeExcludeEngine, ByVal tableView As DataModelView.TableView, ByVal applyColor As Boolean, ByVal classificationColor As Color, ByVal commands As List(Of Developer.Core.DataCube.Commands.ModelViewCommandBase))
        Dim rows As New DataModelView.RowViewCollection(tableView.InScopeRows)
        IncludeExcludeRowViewsHelper(value, trueClassification, falseClassification, unknownClassification, includeExclude, rows.AsReadOnly(), applyColor, classificationColor, commands)
    End Sub

    ''' <summary>
    ''' Whole-table form. It appends three commands: remove classificationToRemove, remove
    ''' otherClassificationToRemove, then add classificationToAdd. If the list is run in order, the
    ''' added classification lands after both others are cleared.
    ''' </summary>
    Private Sub ReplaceRowViewClassification(ByVal classificationToAdd As Identification.ClassificationBase, ByVal classificationToRemove As Identification.ClassificationBase, ByVal otherClassificationToRemove As Identification.ClassificationBase, ByVal includeExclude As Common.IncludeExcludeEngine, ByVal tableView As DataModelView.TableView, ByVal commands As List(Of Developer.Core.DataCube.Commands.ModelViewCommandBase))
        Dim addClassification As Developer.Core.DataCube.Commands.AddRowViewClassification
        Dim removeClassification As New Developer.Core.DataCube.Commands.RemoveRowViewClassification(tableView, classificationToRemove)
        commands.Add(removeClassification)
        removeClassification = New Developer.Core.DataCube.Commands.RemoveRowViewClassification(tableView, otherClassificationToRemove)
        commands.Add(removeClassification)
        addClassification = New Developer.Core.DataCube.Commands.AddRowViewClassification(tableView, classificationToAdd)
        commands.Add(addClassification)
    End Sub

    ''' <summary>
    ''' Row-set form of the replacement above, with the same command order, limited to the given
    ''' rows.
    ''' </summary>
    Private Sub ReplaceRowViewClassification(ByVal classificationToAdd As Identification.ClassificationBase, ByVal classificationToRemove As Identification.ClassificationBase, ByVal otherClassificationToRemove As Identification.ClassificationBase, ByVal rows As DataModelView.RowViewCollection, ByVal commands As List(Of Developer.Core.DataCube.Commands.ModelViewCommandBase))
        Dim addClassification As Developer.Core.DataCube.Commands.AddRowViewClassification
        ' The owning table is taken from the first row, so rows must hold at least one row, and
        ' all rows are treated as belonging to that table.
        Dim removeClassification As New Developer.Core.DataCube.Commands.RemoveRowViewClassification(rows.First.Table, classificationToRemove, rows)
        commands.Add(removeClassification)
        removeClassification = New Developer.Core.DataCube.Commands.RemoveRowViewClassification(rows.First.Table, otherClassificationToRemove, rows)
        commands.Add(removeClassification)
        addClassification = New Developer.Core.DataCube.Commands.AddRowViewClassification(rows, classificationToAdd)
        commands.Add(addClassification)
    End Sub

    ''' <summary>
    ''' Whole-table form. It appends one appearance command, but only when the table view has
    ''' in-scope rows.
    ''' </summary>
    Private Sub ProcessSetRowViewAppearance(setAppearance As TemplateItem.SetRowViewAppearance, tableView As DataModelView.TableView, ByVal commands As List(Of Developer.Core.DataCube.Commands.ModelViewCommandBase))


        If tableView.InScopeRows.Count > 0 Then
            ' Color and transparency together give one combined command. Color alone gives a
            ' color-only command.
            If setAppearance.HasColor And setAppearance.HasTransparency Then
                commands.Add(
                    New Developer.Core.DataCube.Commands.SetRowViewAppearance(
                    tableView,
                    setAppearance.Color,
                    New ReferenceGeometry.Transparency(setAppearance.TransparencyResolved)))
            ElseIf setAppearance.HasColor Then
                commands.Add(
                    New Developer.Core.DataCube.Commands.SetRowViewAppearance(
                    tableView,
                    setAppearance.Color))
            Else
                ' This branch runs whenever HasColor is False, whether or not HasTransparency is
                ' set, and it always uses TransparencyResolved.
                commands.Add(
                    New Developer.Core.DataCube.Commands.SetRowViewAppearance(
                    tableView,
                    New ReferenceGeometry.Transparency(setAppearance.TransparencyResolved)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Row-set form with the same three-way choice as the table form. It has no empty check, so an
    ''' empty row set still gets a command.
    ''' </summary>
    Private Sub ProcessSetRowViewAppearance(setAppearance As TemplateItem.SetRowViewAppearance, rows As IEnumerable(Of DataModelView.RowView), ByVal commands As List(Of Developer.Core.DataCube.Commands.ModelViewCommandBase))


        If setAppearance.HasColor And setAppearance.HasTransparency Then
            commands.Add(
                New Developer.Core.DataCube.Commands.SetRowViewAppearance(
                rows,
                setAppearance.Color,
                New ReferenceGeometry.Transparency(setAppearance.TransparencyResolved)))
        ElseIf setAppearance.HasColor Then
            commands.Add(
                New Developer.Core.DataCube.Commands.SetRowViewAppearance(
                rows,
                setAppearance.Color))
        Else
            commands.Add(
                New Developer.Core.DataCube.Commands.SetRowViewAppearance(
                rows,
                New ReferenceGeometry.Transparency(setAppearance.TransparencyResolved)))
        End If
    End Sub

    ''' <summary>
    ''' For each value in FindValues, it collects the rows whose target column matches that value
    ''' under the resolved string operator and case sensitivity, then appends one appearance command
    ''' per value that matched anything.
    ''' </summary>
    Private Sub ProcessSetRowViewAppearance(setAppearance As TemplateItem.SetRowViewAppearanceBasedOnStringValues, tableView As DataModelView.TableView, ByVal commands As List(Of Developer.Core.DataCube.Commands.ModelViewCommandBase))

        Dim targetColumn As DataModelView.ColumnView = Nothing
        ' If the column key or name does not resolve on this table view, no commands are added.
        If TryGetIdentity(setAppearance.FindColumnKeyOrName, tableView, targetColumn) Then
            For Each lookupItem In setAppearance.FindValues
                ' Each lookup value is matched separately. A row matching two values receives two
                ' commands, and if the list is run in order, the later value's appearance is the
                ' one that remains.
                Dim rows As DataModelView.RowViewCollection = GetRowViewsForIncludeFilterItem(tableView, targetColumn, setAppearance.FindStringOperatorResolved, setAppearance.FindCaseSensitiveResolved, lookupItem, True)
                If rows.Count > 0 Then
                    If setAppearance.HasColor And setAppearance.HasTransparency Then
                        commands.Add(
                            New Developer.Core.DataCube.Commands.SetRowViewAppearance(
                            rows,
                            setAppearance.Color,
                            New ReferenceGeometry.Transparency(setAppearance.TransparencyResolved)))
                    ElseIf setAppearance.HasColor Then
                        commands.Add(
                            New Developer.Core.DataCube.Commands.SetRowViewAppearance(
                            rows,
                            setAppearance.Color))
                    Else
                        commands.Add(
                            New Developer.Core.DataCube.Commands.SetRowViewAppearance(
                            rows,
                            New ReferenceGeometry.Transparency(setAppearance.TransparencyResolved)))
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub ProcessSetRowViewAppearance(setAppearance As TemplateItem.SetRowViewAppearanceBasedOnBooleanValue, tableView As DataModelView.TableView, ByVal commands As List(Of Developer.Core.DataCube.Commands.ModelViewCommandBase))

        Dim targetColumn As DataModelView.ColumnView = Nothing
        If TryGetIdentity(setAppearance.FindColumnKeyOrName, tableView, targetColumn) Then
            ' The rows come from the exclude-filter helper for FindValueResolved. Unlike the
            ' string-values form, the row count is not checked before the command is appended.
            Dim rows As DataModelView.RowViewCollection = GetRowViewsForExcludeFilterItem(tableView, targetColumn, setAppearance.FindValueResolved, True)
            If setAppearance.HasColor And setAppearance.HasTransparency Then
                commands.Add(
                    New Developer.Core.DataCube.Commands.SetRowViewAppearance(
                    rows,
                    setAppearance.Color,
                    New ReferenceGeometry.Transparency(setAppearance.TransparencyResolved)))
            ElseIf setAppearance.HasColor Then
                commands.Add(
                    New Developer.Core.DataCube.Commands.SetRowViewAppearance(
                    rows,
                    setAppearance.Color))
            Else
                commands.Add(
                    New Developer.Core.DataCube.Commands.SetRowViewAppearance(
                    rows,
                    New ReferenceGeometry.Transparency(setAppearance.TransparencyResolved)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends a SetRowGroupPropertyValue command to a model-level command list. The value is
    ''' converted to the property's data type and unit first. If either the identity or the property
    ''' definition cannot be found, nothing is added.
    ''' </summary>
    Private Sub SetRowGroupPropertyValue(ByVal group As Belritro.Simplebim.Developer.Core.DataCube.DataModel.RowGroupBase, columnKeyOrName As String, cellValue As TemplateItem.CellValue, item As TemplateItem.TemplateItemBase, commands As List(Of Developer.Core.DataCube.Commands.ModelCommandBase), ByVal unitSystem As Dictionary(Of Developer.Core.Units.UnitType, Developer.Core.Units.UnitDefinitionBase), inScopeView As DataModelView.ModelView)

        Dim propertiesKey As Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase = Nothing
        Dim [property] As DataModel.RowGroupPropertyDefinition = Nothing

        ' The identity is looked up in the whole cube, not just the group, and the group must then
        ' define a property under that key.
        If TryGetIdentity(columnKeyOrName, item, inScopeView.Cube, True, propertiesKey) Then
            If group.GroupProperties.TryGetPropertyDefinition(propertiesKey, [property]) Then

                ' The unit comes from the property definition for the in-scope model. The
                ' converted value therefore matches what the group stores, with unitSystem
                ' supplying the target units.
                Dim cellValueBase = cellValue.GetCellValue([property].DataType, [property].Unit(inScopeView.Model), unitSystem, Me)

                Dim setGroupProperty = New Developer.Core.DataCube.Commands.SetRowGroupPropertyValue(group, propertiesKey, cellValueBase)
                commands.Add(setGroupProperty)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Nothing gives defaultValue, and so does unparsable text. Both ',' and '.' are read as
    ''' the decimal mark. Under a culture where "1.1" parses as a decimal, "2,5" becomes "2.5" and yields
    ''' 2.5. Elsewhere "2.5" becomes "2,5". Text holding both marks, such as "1,000.5", becomes
    ''' "1.000.5" and falls back to defaultValue.
    ''' </summary>
    Friend Shared Function ParseNullableDouble(ByVal value As String, ByVal defaultValue As Double?) As Double?
        Dim result As Double?
        If value Is Nothing Then
            result = defaultValue
        Else
            Dim parsedValue As Double
            ' The first call under any culture runs the test. The result is then kept for every
            ' later call, while the final parse uses the culture current at each call.
            If Not _dotIsDecimalSeparator.HasValue Then
                Dim testValue As Double
                ' Float style allows a decimal point but not thousands grouping. "1.1" therefore
                ' succeeds only where '.' is the current decimal mark.
                _dotIsDecimalSeparator = Double.TryParse("1.1", Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, testValue)
            End If
            If _dotIsDecimalSeparator.GetValueOrDefault() Then
                value = value.Replace(",", ".")
            Else
                value = value.Replace(".", ",")
            End If
            ' This parse uses the current culture and the default Double styles. Text such as
            ' "abc" or "" fails and gives defaultValue.
            If Not Double.TryParse(value, parsedValue) Then
                result = defaultValue
            Else
                result = parsedValue
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads a percentage and returns what remains as a fraction. fraction is only written on
    ''' success. Nothing or unparsable text returns False.
    ''' </summary>
    Friend Shared Function TryParseInvertedPercentage(ByVal value As String, ByRef fraction As Double) As Boolean
        Dim result As Boolean
        Dim percentage As Double? = ParseNullableDouble(value, Nothing)
        If percentage.HasValue Then
            ' Example: "25" gives 1 - 0.25 = 0.75, and "100" gives 0. Nothing clamps the input, so
            ' "150" gives -0.5 and "-20" gives 1.2.
            fraction = 1.0 - percentage.Value / 100.0
            result = True
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Nothing or unparsable text gives defaultValue.
    ''' </summary>
    Friend Shared Function ParseNullableInteger(ByVal value As String, ByVal defaultValue As Integer?) As Integer?
        Dim result As Integer?
        If value Is Nothing Then
            result = defaultValue
        Else
            Dim parsedValue As Integer
            ' The default Integer style accepts a sign and surrounding whitespace but no decimal
            ' mark or grouping. "2.5", "1,000" and values beyond Int32 range all fall back to
            ' defaultValue.
            If Not Integer.TryParse(value.ToString(), parsedValue) Then
                result = defaultValue
            Else
                result = parsedValue
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Maps template yes/no text to LogicalType. Anything unrecognised, including Nothing, "" and
    ''' "1", gives Unknown rather than an error.
    ''' </summary>
    Friend Shared Function ParseLogical(ByVal value As String) As LogicalType
        Dim result As LogicalType
        If String.IsNullOrEmpty(value) Then
            result = LogicalType.Unknown
        Else
            ' Upper-casing and trimming make " yes ", "True" and "FALSE" all match.
            Dim upperValue As String = value.ToUpper().Trim()
            If upperValue = "YES" OrElse upperValue = "TRUE" Then
                result = LogicalType.True
            ElseIf upperValue = "NO" OrElse upperValue = "FALSE" Then
                result = LogicalType.False
            Else
                result = LogicalType.Unknown
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Registers a model row group with the in-scope view. The group is added to InScopeGroups, and
    ''' the view group that returns is added to FilteredInGroups, so the new group is both in scope
    ''' and in the filtered set.
    ''' </summary>
    Private Sub AddGroup(ByVal modelRowGroup As Belritro.Simplebim.Developer.Core.DataCube.DataModel.RowGroupBase, ByVal inScopeView As DataModelView.ModelView)
        Dim viewGroup As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.RowViewGroup = inScopeView.InScopeGroups.Add(modelRowGroup)
        inScopeView.FilteredInGroups.Add(viewGroup)
    End Sub

    ''' <summary>
    ''' Returns the source keys a template item targets. Any key other than "all" is returned alone
    ''' and unchecked. sourceKey must not be Nothing, because Equals is called on it.
    ''' </summary>
    Private Function GetResultKeys(ByVal sourceKey As String, ByVal tableKey As String, ByVal objecClass As String, ByVal item As TemplateItem.TemplateItemBase, ByVal inScopeView As ModelView) As List(Of String)
        Dim result As New List(Of String)
        Dim objectClassIdentity As Identification.IdentityBase = Nothing
        ' Matching "all" ignores case. It expands to every in-scope table that has rows and whose
        ' identities include objecClass and, when given, tableKey.
        If sourceKey.Equals("all", StringComparison.OrdinalIgnoreCase) Then
            For Each inScopeTable In inScopeView.InScopeTables
                Dim modelTable = inScopeTable.ModelTable
                ' Tables with no model rows are skipped even when their class matches.
                If modelTable.Rows.Count > 0 Then
                    ' reportError is False, so a table that does not match is skipped silently. A
                    ' Nothing objecClass never matches, so "all" with no object class yields an
                    ' empty list.
                    If TryFindObjectClassIdentity(objecClass, item, modelTable, False, objectClassIdentity) Then
                        ' tableKey is checked against the same table's identities. The matched
                        ' identity overwrites objectClassIdentity, which only serves as an out
                        ' slot here.
                        If Not String.IsNullOrEmpty(tableKey) Then
                            If TryFindObjectClassIdentity(tableKey, item, modelTable, False, objectClassIdentity) Then
                                result.Add(modelTable.SourceIdentity.SourceKey)
                            End If
                        Else
                            result.Add(modelTable.SourceIdentity.SourceKey)
                        End If
                    End If
                End If
            Next
        Else
            result.Add(sourceKey)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the IFC4 key mapped from resultKey when the IFC4 identities know one, and otherwise
    ''' resultKey unchanged.
    ''' </summary>
    Private Function ToSimpleIFC4ResultKey(resultKey As String) As String

        Dim ifc4Key As String = String.Empty
        Dim simpleIfc4Key As String = String.Empty
        If Developer.Core.Libraries.IFC4.Identities.TryGetIFC4Key(resultKey, ifc4Key) Then
            simpleIfc4Key = ifc4Key
            Return simpleIfc4Key
        End If

        Return resultKey

    End Function

    ''' <summary>
    ''' Model form. Resolves object-class text to a model table and reports an error only when
    ''' reportError is set. objectClass must not be Nothing, because the fallback calls ToUpper on
    ''' it.
    ''' </summary>
    Private Function TryFindObjectClassIdentity(ByVal objectClass As String, item As TemplateItem.TemplateItemBase, ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model, reportError As Boolean, ByRef tableOut As DataModel.Table) As Boolean
        Dim result As Boolean = False
        Dim objectClassIdentity As Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase = Nothing
        Dim entityTable As DataModel.Table = Nothing
        ' With replacement active, the text is first mapped to its original name and looked up
        ' directly in the cube's identities. This skips the scan when the lookup succeeds.
        If Belritro.Simplebim.Developer.Core.DataCube.DataModel.EntityNameReplacer.ReplacesIFC4ObjectNames And objectClass IsNot Nothing Then
            objectClass = DataModel.EntityNameReplacer.GetOriginalByIFC4ValueNameSearchFriendly(objectClass)
            If model.Cube.Identities.TryGetValue(objectClass, objectClassIdentity) Then
                entityTable = model.Tables(objectClassIdentity)
            End If
        End If
        ' If the mapped lookup left no table, it falls back to a scan of every table's identities,
        ' where the first table with a matching name wins.
        If entityTable Is Nothing Then
            ' If the replacer already changed objectClass, the scan and any error message use the
            ' mapped, upper-cased text rather than the caller's input.
            objectClass = objectClass.ToUpper
            For Each table In model.Tables
                For Each identity In table.Identities
                    ' Only the identity name is trimmed. Text with leading or trailing spaces
                    ' never matches.
                    If identity.Name.ToUpper.Trim = objectClass Then
                        tableOut = table
                        result = True
                        ' The jump leaves both loops, skips the error report and reaches the final
                        ' Return with result True.
                        GoTo endVar
                    End If
                Next
            Next
            If reportError Then
                ReportAppError(String.Format("Unknown Object Class: {0}", objectClass), item)
            End If
            Return False
endVar:
        Else
            tableOut = entityTable
            Return True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Table form, written from GetResultKeys: True when one of the table's identities is the
    ''' object class, by key or by name (compared as the model form does).
    ''' </summary>
    Private Function TryFindObjectClassIdentity(ByVal objectClass As String, item As TemplateItem.TemplateItemBase, ByVal table As DataModel.Table, reportError As Boolean, ByRef identityOut As Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase) As Boolean
        If objectClass IsNot Nothing Then
            For Each identity In table.Identities
                If identity.SourceKey = objectClass OrElse identity.Name.ToUpper.Trim = objectClass.ToUpper Then
                    identityOut = identity
                    Return True
                End If
            Next
        End If
        If reportError Then
            ReportAppError(String.Format("Unknown Object Class: {0}", objectClass), item)
        End If
        Return False
    End Function

    ''' <summary>
    ''' View form. Resolves object-class text to an in-scope table view. A table that exists in the
    ''' model but is out of scope counts as not found.
    ''' </summary>
    Private Function TryFindObjectClassIdentity(ByVal objectClass As String, item As TemplateItem.TemplateItemBase, ByVal modelView As DataModelView.ModelView, reportError As Boolean, ByRef tableOut As DataModelView.TableView) As Boolean
        Dim result As Boolean = False
        Dim objectClassIdentity As Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase = Nothing
        Dim entityTable As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = Nothing
        Dim entityTableView As DataModelView.TableView = Nothing
        ' The fast path needs three steps to succeed: the cube identity, the model table for that
        ' identity, and an in-scope view of that table. Otherwise it falls through to the scans.
        If Belritro.Simplebim.Developer.Core.DataCube.DataModel.EntityNameReplacer.ReplacesIFC4ObjectNames And objectClass IsNot Nothing Then
            objectClass = DataModel.EntityNameReplacer.GetOriginalByIFC4ValueNameSearchFriendly(objectClass)
            If modelView.Cube.Identities.TryGetValue(objectClass, objectClassIdentity) Then
                entityTable = modelView.Model.Tables(objectClassIdentity)
                If entityTable IsNot Nothing Then
                    ' Looked up by table key among in-scope tables only, so out-of-scope tables
                    ' fall through to the scans.
                    entityTableView = modelView.InScopeTables(entityTable.Key)
                    If entityTableView IsNot Nothing Then
                        tableOut = entityTableView
                        Return True
                    End If
                End If
            End If
        End If
        If entityTableView Is Nothing Then
            ' As in the model form, the scans use the possibly mapped text, upper-cased. A Nothing
            ' objectClass fails here.
            objectClass = objectClass.ToUpper
            ' Table view names are checked across all tables before any identity. A table whose
            ' name matches wins over an earlier table whose identity matches.
            For Each tableView As DataModelView.TableView In modelView.InScopeTables
                If tableView.Name.ToUpper.Trim = objectClass Then
                    tableOut = tableView
                    result = True
                    GoTo endVar
                End If
            Next
            ' Second pass: identity names on each in-scope table view, in table order.
            For Each tableView As DataModelView.TableView In modelView.InScopeTables
                For Each identity In tableView.Identities
                    If identity.Name.ToUpper.Trim = objectClass Then
                        tableOut = tableView
                        result = True
                        GoTo endVar
                    End If
                Next
            Next
            If reportError Then
                ReportAppError(String.Format("Unknown Object Class: {0}", objectClass), item)
            End If
            Return False
' Both scans jump here on a match and return True. A failed search has already returned False
' after the optional error report.
endVar:
            Return result
        End If
        Return True
    End Function


End Class
