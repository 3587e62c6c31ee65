' Turns single rows of a template worksheet into template items and appends them to the template
' section the caller passes in, one shared function per section kind. Each function reads its
' cells from column index 2 onward. Lists come from ReadSingleCellCollectionReplacing, which is
' given the variables and localized strings; single values come from GetCellValue. Each function
' then builds one item per listed object, or per object and property pair, and adds it to
' section.Items. After that it reports warnings for missing values and returns True. Any exception
' is handed to IgnoreException with the one-based row number, and the function returns False so
' the caller can tell the row failed.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection.CopyCellValues
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection.IncludeExcludeColumnViews
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection.IncludeExcludeRowViewsBasedOnBooleanValues
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection.IncludeExcludeRowViewsBasedOnStringValues
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection.IncludeExcludeTableViews
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection.MoveAndRotate
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection.SetApperancesForRowViews
Imports Infragistics.Documents.Excel
Imports System.Text.RegularExpressions
#End Region

Namespace Excel

Partial Public Class ExcelEngine
    ''' <summary>
    ''' Builds one SetRowViewAppearance item per object in column index 2. The Visible color comes
    ''' from column 3 and the background color text from column 4. In the section named "OLD", a row
    ''' with a value in column 5 is skipped.
    ''' </summary>
    Private Shared Function SetApperancesForRowViews(sheet As Infragistics.Documents.Excel.Worksheet,
                                                     row As Infragistics.Documents.Excel.WorksheetRow,
                                                     section As Template.TemplateSection.SetApperancesForRowViews,
                                                     sectionName As String,
                                                     variables As Dictionary(Of String, List(Of String)),
                                                     localizedStrings As Dictionary(Of String, String)
                                                     ) As Boolean

        Dim Success As Boolean
        Dim Visible As System.Drawing.Color
        Try
            ' Get the cell values.
            Dim Obj As List(Of String) = ReadSingleCellCollectionReplacing(row.Cells(2), True, False, variables, localizedStrings)
            Dim BackgroundColor As String = GetCellValue(row.Cells(4), True, localizedStrings)
            Dim ExistingProp As String = GetCellValue(row.Cells(5), True, localizedStrings)

            ' Returns False before any item is added and without a warning, so such a row leaves
            ' the section unchanged. And evaluates both sides here, but both are plain string
            ' checks.
            If sectionName = "OLD" And Not String.IsNullOrEmpty(ExistingProp) Then
                Return False
            End If

            For Each oI As String In Obj
                Dim Item As TemplateItem.SetRowViewAppearance
                ' GetColor is asked again for every object, though it always reads the same cell.
                ' When it returns True, the item also carries the Visible color; otherwise the
                ' constructor without a color is used.
                If GetColor(row.Cells(3), Visible) Then
                    Item = New TemplateItem.SetRowViewAppearance(oI, Visible, BackgroundColor)
                Else
                    Item = New TemplateItem.SetRowViewAppearance(oI, BackgroundColor)
                End If
                section.Items.Add(Item)

            Next

            ' Warnings.
            If Obj.Count = 0 Then ReportWarning(String.Format("Row {0}: missing Object", row.Index + 1))

            Success = True
        Catch Exc As Exception
            ' row.Index is zero-based, so adding 1 gives the row number a user sees in the sheet.
            IgnoreException(row.Index + 1, Exc)
            Success = False
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Builds CopyCellValues items, one per object in column index 2. Columns 3 and 4 hold the From
    ''' and To properties, and columns 5 to 7 hold the fixed value, its target property and the copy
    ''' option. A bracketed prefix on the From property, such as "[Space].Name", chooses a related
    ''' source object instead of the object itself.
    ''' </summary>
    Private Shared Function CopyValues(sheet As Infragistics.Documents.Excel.Worksheet,
                                       row As Infragistics.Documents.Excel.WorksheetRow,
                                       section As Template.TemplateSection.CopyCellValues,
                                       variables As Dictionary(Of String, List(Of String)),
                                       localizedStrings As Dictionary(Of String, String)
                                       ) As Boolean

        Dim Success As Boolean
        ' Anchored at the start of the text, this captures everything between the first "[" and
        ' the last "]." because .* is greedy. For example, "[Space].Name" gives the group "Space",
        ' while "[A].[B].C" gives "A].[B".
        Dim regExpSeparatedObject As String = "^\[(.*)\]\."
        Dim regExpSeparatedObjectMatch As Match
        Dim regExpSeparatedObjectCategory As String
        Dim Obj As List(Of String)
        Dim PrpFrom As String
        Dim PrpFromItem As String
        Dim PrpTo As String
        Dim Force As Boolean
        Dim ValueFix As String
        Dim ValueFixPrpTo As String
        Dim CopyOption As String
        Dim ValueFixGroupTo As String
        Dim ValueFixClasificationType As String
        Dim ValueFixClasificationTo As String
        Dim regEx As String
        Dim regExDestination As String
        Dim itemAdded As Boolean = False
        ' Set to True by every group and classification case below. It blanks a From property of
        ' "Name" and suppresses the missing From/To warnings after the loop.
        Dim RESharedTest As Boolean = False

        Try
            ' Get the cell values.
            Obj = ReadSingleCellCollectionReplacing(row.Cells(2), True, False, variables, localizedStrings)
            PrpFrom = GetCellValue(row.Cells(3), True, localizedStrings)
            PrpTo = GetCellValue(row.Cells(4), True, localizedStrings)

            ValueFix = GetCellValue(row.Cells(5), True, localizedStrings)
            ValueFixPrpTo = GetCellValue(row.Cells(6), True, localizedStrings)
            CopyOption = GetCellValue(row.Cells(7), True, localizedStrings)

            ' Query the properties of every oI object.
            For Each oI As String In Obj

                ' These per-object values start again from the raw From property and empty strings
                ' on each pass, so one object's prefix parsing does not carry its strings into the
                ' next item.
                PrpFromItem = PrpFrom
                regEx = String.Empty
                regExDestination = String.Empty
                ValueFixGroupTo = String.Empty
                ValueFixClasificationType = String.Empty
                ValueFixClasificationTo = String.Empty

                ' control PrpFrom and find if includes [*].

                If Not String.IsNullOrWhiteSpace(PrpFromItem) Then
                    ' Without a match, PrpFromItem stays as written and regEx and regExDestination
                    ' stay empty, so the item copies directly from the object's own property.
                    regExpSeparatedObjectMatch = System.Text.RegularExpressions.Regex.Match(PrpFromItem, regExpSeparatedObject)

                    If regExpSeparatedObjectMatch.Success Then
                        ' extract regex, module, class e.t.c.

                        regExpSeparatedObjectCategory = regExpSeparatedObjectMatch.Groups(1).Value

                        ' Strips the whole matched prefix, including the trailing dot. For
                        ' "[Space].Name" the match is "[Space]." with 8 characters, which leaves
                        ' "Name".
                        PrpFromItem = PrpFromItem.Substring(regExpSeparatedObjectMatch.Value.Length)

                        ' The preset names are matched case-insensitively and with spaces ignored,
                        ' so "Building Storey" reaches the BUILDINGSTOREY case.
                        Select Case regExpSeparatedObjectCategory.ToUpper.Replace(" ", "")
                            ' Without a destination, the container lookup uses DC:CONTAINEDBY
                            ' alone, with no target type.
                            Case "CONTAINER"
                                regEx = "DC:CONTAINEDBY"
                            Case "SPACE"
                                regEx = "DC:CONTAINEDBY"
                                regExDestination = "DC:SPACE"
                            Case "BUILDINGSTOREY"
                                regEx = "DC:CONTAINEDBY"
                                regExDestination = "DC:BUILDINGSTOREY"
                            Case "BUILDING"
                                regEx = "DC:CONTAINEDBY"
                                regExDestination = "DC:BUILDING"
                            Case "SITE"
                                regEx = "DC:CONTAINEDBY"
                                regExDestination = "DC:SITE"
                            Case "PROJECT"
                                regEx = "DC:CONTAINEDBY"
                                regExDestination = "DC:PROJECT"
                            Case "ELEMENTASSEMBLY"
                                regEx = "DC:CONTAINEDBY"
                                regExDestination = "DC:ELEMENTASSEMBLY"
                            ' Uses the same relation and destination as ELEMENTASSEMBLY. Setting
                            ' Force is the only difference, and it matches what a custom
                            ' "...|DC:ELEMENTASSEMBLY>" entry does below.
                            Case "MAINELEMENTASSEMBLY"
                                regEx = "DC:CONTAINEDBY"
                                regExDestination = "DC:ELEMENTASSEMBLY"
                                Force = True
                            Case "CURTAINWALL"
                                regEx = "DC:CONTAINEDBY"
                                regExDestination = "DC:CURTAINWALL"
                            ' The model preset follows DC:MODEL:ROW to DC:IFCFILE instead of the
                            ' containment relation used above.
                            Case "MODEL"
                                regEx = "DC:MODEL:ROW"
                                regExDestination = "DC:IFCFILE"

                            ' Group presets set no relation. They only name the group type in
                            ' ValueFixGroupTo and mark the row as a shared-group lookup.
                            Case "ASSET"
                                RESharedTest = True
                                ValueFixGroupTo = "IFC:GROUPS:ASSET"
                            Case "BUILDINGSYSTEM"
                                RESharedTest = True
                                ValueFixGroupTo = "IFC:GROUPS:BUILDINGSYSTEM"
                            Case "DISTRIBUTIONCIRCUIT"
                                RESharedTest = True
                                ValueFixGroupTo = "IFC:GROUPS:DISTRIBUTIONCIRCUIT"
                            Case "DISTRIBUTIONSYSTEM"
                                RESharedTest = True
                                ValueFixGroupTo = "IFC:GROUPS:DISTRIBUTIONSYSTEM"
                            Case "GROUP"
                                RESharedTest = True
                                ValueFixGroupTo = "IFC:GROUPS:GROUP"
                            Case "INVENTORY"
                                RESharedTest = True
                                ValueFixGroupTo = "IFC:GROUPS:INVENTORY"
                            Case "SYSTEM"
                                RESharedTest = True
                                ValueFixGroupTo = "IFC:GROUPS:SYSTEM"
                            Case "ZONE"
                                RESharedTest = True
                                ValueFixGroupTo = "IFC:GROUPS:ZONE"
                            ' The custom form is read from the original category text, so its case
                            ' and spaces are kept. Text without "|" becomes the relation itself.
                            ' With "|", the part before it is the relation and the part after it
                            ' is the destination.
                            Case Else
                                ' ######### New version for RegEx Src object and extra parameters FROM - TO and shared check
                                ' added | in [object Group:name]. => regExpSeparatedObjectCategory
                                If regExpSeparatedObjectCategory.Contains("|") Then
                                    ' Vals always has at least two entries because the text
                                    ' contains "|". Any parts after the second are ignored.
                                    Dim Vals As String() = regExpSeparatedObjectCategory.Split("|")
                                    regEx = Vals(0)
                                    regExDestination = Vals(1)
                                    ' For example, "Group|IFC:GROUPS:ZONE" moves the destination
                                    ' into ValueFixGroupTo and clears the relation, giving the
                                    ' same values as the ZONE preset.
                                    If regEx.Equals("GROUP", StringComparison.OrdinalIgnoreCase) Then
                                        RESharedTest = True
                                        ValueFixGroupTo = regExDestination
                                        regEx = String.Empty
                                        regExDestination = String.Empty
                                    ElseIf regEx.Equals("CLASSIFICATION", StringComparison.OrdinalIgnoreCase) Then
                                        RESharedTest = True
                                        ValueFixGroupTo = "DC:GROUPS:CSI"
                                        ValueFixClasificationType = "DC:GROUPS:CS"
                                        ValueFixClasificationTo = regExDestination
                                        regEx = String.Empty
                                        regExDestination = String.Empty
                                    ElseIf regExDestination.EndsWith(">") Then
                                        ' retyrn instance of object to group *
                                        Force = True
                                        regExDestination = regExDestination.TrimEnd(">"c)
                                    End If
                                Else
                                    regEx = regExpSeparatedObjectCategory
                                End If
                        End Select

                        ' For group and classification sources, a From property of "Name"
                        ' (compared ignoring case) becomes empty before the item is built.
                        If RESharedTest AndAlso PrpFromItem.Equals("Name", StringComparison.OrdinalIgnoreCase) Then
                            PrpFromItem = String.Empty
                        End If

                    End If
                End If

                ' The item receives the parsed prefix values together with the raw To, fixed-value
                ' and option columns. Validating the relation as a regular expression is left to
                ' the item.
                Dim Item = New TemplateItem.CopyCellValues(oI, PrpFromItem, PrpTo, regEx, regExDestination, Force, ValueFixGroupTo, ValueFixClasificationType, ValueFixClasificationTo, ValueFix, ValueFixPrpTo, CopyOption)
                section.Items.Add(Item)

                ' Only the first invalid expression in a row is reported. itemAdded changes only
                ' when a warning is issued, so checking continues for each object until one item
                ' fails.
                If itemAdded = False Then
                    If Item.HasRegularExpressions AndAlso Not Item.IsRegularExpressionsValid Then
                        itemAdded = True
                        ReportWarning($"Row {row.Index + 1}: Invalid regular expression: {Item.RegularExpressionException.Message}")
                    End If
                End If

            Next

            ' Warnings.
            If Obj.Count = 0 Then ReportWarning(String.Format("Row {0}: missing Object", row.Index + 1))
            ' When RESharedTest has been set, empty From and To properties are expected and no
            ' warning is given. The check uses the raw column value, not the stripped PrpFromItem.
            If Not RESharedTest AndAlso String.IsNullOrEmpty(PrpFrom) Then ReportWarning(String.Format("Row {0}: missing From Property", row.Index + 1))
            If String.IsNullOrEmpty(PrpTo) AndAlso Not RESharedTest Then ReportWarning(String.Format("Row {0}: missing To Property", row.Index + 1))

            Success = True
        Catch Exc As Exception
            IgnoreException(row.Index + 1, Exc)
            Success = False
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Builds the cross product of objects in column index 2 and views in column 3. Every pair
    ''' shares the property in column 4, so two objects and three views give six
    ''' IncludeExcludeColumnView items.
    ''' </summary>
    Private Shared Function IncludeExcludeColumnViews(sheet As Infragistics.Documents.Excel.Worksheet,
                                                      row As Infragistics.Documents.Excel.WorksheetRow,
                                                      section As Template.TemplateSection.IncludeExcludeColumnViews,
                                                      variables As Dictionary(Of String, List(Of String)),
                                                      localizedStrings As Dictionary(Of String, String)
                                                      ) As Boolean

        Dim Success As Boolean
        Dim Obj As List(Of String)
        Dim Prp As String
        Dim Vws As List(Of String)

        Try
            ' Get the cell values.
            Obj = ReadSingleCellCollectionReplacing(row.Cells(2), True, False, variables, localizedStrings)
            ' When the view list is empty, the inner loop never runs, so no items are added for
            ' any object, even though a warning is the only sign of it.
            Vws = ReadSingleCellCollectionReplacing(row.Cells(3), True, False, variables, localizedStrings)
            Prp = GetCellValue(row.Cells(4), True, localizedStrings)

            ' Query the properties and views of every oI object.
            For Each oI As String In Obj
                For Each vW As String In Vws
                    Dim Item = New TemplateItem.IncludeExcludeColumnView(oI, vW, Prp)
                    section.Items.Add(Item)
                Next
            Next

            ' Warnings.
            If Obj.Count = 0 Then ReportWarning(String.Format("Row {0}: missing Object", row.Index + 1))
            ' Reports the empty view list from column 3 under this wording.
            If Vws.Count = 0 Then ReportWarning(String.Format("Row {0}: missing Property", row.Index + 1))

            Success = True
        Catch Exc As Exception
            IgnoreException(row.Index + 1, Exc)
            Success = False
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Creates one IncludeExcludeTableView item per object in column index 2, all with the same
    ''' view text from column 3.
    ''' </summary>
    Private Shared Function IncludeExcludeTableViews(sheet As Infragistics.Documents.Excel.Worksheet,
                                                     row As Infragistics.Documents.Excel.WorksheetRow,
                                                     section As Template.TemplateSection.IncludeExcludeTableViews,
                                                     variables As Dictionary(Of String, List(Of String)),
                                                     localizedStrings As Dictionary(Of String, String)
                                                     ) As Boolean

        Dim Success As Boolean
        Dim Obj As List(Of String)
        Dim Vws As String
        Dim Visible As System.Drawing.Color
        Dim Item As TemplateItem.IncludeExcludeTableView

        Try
            ' Get the cell values.
            Obj = ReadSingleCellCollectionReplacing(row.Cells(2), True, False, variables, localizedStrings)
            Vws = GetCellValue(row.Cells(3), True, localizedStrings)

            ' Query the properties and views of every oI object.
            For Each oI As String In Obj
                ' The optional color is read from the fill of the same column 3 cell that holds
                ' the view text.
                If GetColor(row.Cells(3), Visible) Then
                    Item = New TemplateItem.IncludeExcludeTableView(oI, Vws, Visible)
                Else
                    Item = New TemplateItem.IncludeExcludeTableView(oI, Vws)
                End If
                section.Items.Add(Item)
            Next

            ' Warnings.
            If Obj.Count = 0 Then ReportWarning(String.Format("Row {0}: missing Object", row.Index + 1))

            Success = True
        Catch Exc As Exception
            IgnoreException(row.Index + 1, Exc)
            Success = False
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Creates one item per object in column index 2 and per text property in column 4. Each item
    ''' shares column 3's property, column 5's operator, column 6's value and column 7's text list.
    ''' Only the first item built is checked for operator problems.
    ''' </summary>
    Private Shared Function IncludeExcludeRowViewsBasedOnStringValues(sheet As Infragistics.Documents.Excel.Worksheet,
                                                                      row As Infragistics.Documents.Excel.WorksheetRow,
                                                                      section As Template.TemplateSection.IncludeExcludeRowViewsBasedOnStringValues,
                                                                      variables As Dictionary(Of String, List(Of String)),
                                                                      localizedStrings As Dictionary(Of String, String)
                                                                      ) As Boolean

        Dim Success As Boolean
        Dim Obj As List(Of String)
        Dim PrpFindressing As String
        Dim PrpTextFindressing As List(Of String)
        Dim Ops As String
        Dim TxL As String
        Dim Opt As List(Of String)
        Dim Visible As System.Drawing.Color
        Dim Item As TemplateItem.IncludeExcludeRowViewsBasedOnStringValues
        Dim ItemAdded As Boolean = False

        Try
            ' Get the cell values.
            Obj = ReadSingleCellCollectionReplacing(row.Cells(2), True, False, variables, localizedStrings)
            PrpFindressing = GetCellValue(row.Cells(3), True, localizedStrings)
            ' Columns 4 and 7 can hold several entries, so they are read as lists. Only column 4
            ' multiplies the items; the column 7 list is passed whole to each item.
            PrpTextFindressing = ReadSingleCellCollectionReplacing(row.Cells(4), True, False, variables, localizedStrings)
            Ops = GetCellValue(row.Cells(5), True, localizedStrings)
            TxL = GetCellValue(row.Cells(6), True, localizedStrings)
            Opt = ReadSingleCellCollectionReplacing(row.Cells(7), True, False, variables, localizedStrings)

            ' Query the properties and views of every oI object.
            For Each oI As String In Obj
                For Each pT As String In PrpTextFindressing
                    If GetColor(row.Cells(3), Visible) Then
                        Item = New TemplateItem.IncludeExcludeRowViewsBasedOnStringValues(oI, PrpFindressing, pT, Ops, Opt, TxL, Visible)
                    Else
                        Item = New TemplateItem.IncludeExcludeRowViewsBasedOnStringValues(oI, PrpFindressing, pT, Ops, Opt, TxL)
                    End If
                    section.Items.Add(Item)
                    ' The operator and text values are the same for every item in the row, so
                    ' checking the first item is enough. ItemAdded is set after that first item
                    ' whether or not a warning was raised.
                    If ItemAdded = False Then
                        ' When the operator cell is empty, both checks are skipped here, and the
                        ' missing operator is reported after the loop instead.
                        If Not String.IsNullOrEmpty(Item.FindStringOperator) Then
                            ' The item resolves the operator text into a Query.StringOperator
                            ' itself, and Unknown means the text did not match any operator.
                            If Item.FindStringOperatorResolved = Query.StringOperator.Unknown Then
                                ReportWarning(String.Format("Row {0}: Unknown Operator {1}", row.Index + 1, Ops))
                            End If

                            ' An empty text list is accepted only with Equal or NotEqual. With any
                            ' other resolved operator, including Unknown, an empty column 7 adds a
                            ' second warning.
                            If Not (Item.FindStringOperatorResolved = Query.StringOperator.Equal Or Item.FindStringOperatorResolved = Query.StringOperator.NotEqual) AndAlso Opt.Count = 0 Then
                                ReportWarning(String.Format("Row {0}: empty Text Value is only allowed if operator is Equal or NotEqual", row.Index + 1))
                            End If
                        End If
                        ItemAdded = True
                    End If
                Next
            Next
            ' Warnings.
            If Obj.Count = 0 Then ReportWarning(String.Format("Row {0}: missing Object", row.Index + 1))
            ' With no text properties, the inner loop adds nothing, so the row yields no items,
            ' yet it still returns True.
            If PrpTextFindressing.Count = 0 Then ReportWarning(String.Format("Row {0}: missing Text Property", row.Index + 1))
            If String.IsNullOrEmpty(Ops) Then ReportWarning(String.Format("Row {0}: missing Text Operator", row.Index + 1))

            Success = True
        Catch Exc As Exception
            IgnoreException(row.Index + 1, Exc)
            Success = False
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Creates one IncludeExcludeRowViewsBasedOnBooleanValue item per object in column index 2 and
    ''' per Yes/No property in column 4. Each item shares the property in column 3 and the Yes/No
    ''' value in column 5.
    ''' </summary>
    Private Shared Function IncludeExcludeRowViewsBasedOnBooleanValues(sheet As Infragistics.Documents.Excel.Worksheet,
                                                                       row As Infragistics.Documents.Excel.WorksheetRow,
                                                                       section As Template.TemplateSection.IncludeExcludeRowViewsBasedOnBooleanValues,
                                                                       variables As Dictionary(Of String, List(Of String)),
                                                                       localizedStrings As Dictionary(Of String, String)
                                                                       ) As Boolean

        Dim Success As Boolean
        Dim Obj As List(Of String)
        Dim PrpYesNo As String
        Dim PrpBoolean As List(Of String)
        Dim YesNo As String
        Dim Visible As System.Drawing.Color
        Dim Item As TemplateItem.IncludeExcludeRowViewsBasedOnBooleanValue

        Try
            ' Get the cell values.
            Obj = ReadSingleCellCollectionReplacing(row.Cells(2), True, False, variables, localizedStrings)
            PrpYesNo = GetCellValue(row.Cells(3), True, localizedStrings)
            PrpBoolean = ReadSingleCellCollectionReplacing(row.Cells(4), True, False, variables, localizedStrings)
            YesNo = GetCellValue(row.Cells(5), True, localizedStrings)

            ' Query the properties and views of every oI object.
            For Each oI As String In Obj
                For Each pP As String In PrpBoolean
                    ' As in the string-value variant, the color comes from column 3 and is read
                    ' again for every pair.
                    If GetColor(row.Cells(3), Visible) Then
                        Item = New TemplateItem.IncludeExcludeRowViewsBasedOnBooleanValue(oI, PrpYesNo, pP, YesNo, Visible)
                    Else
                        Item = New TemplateItem.IncludeExcludeRowViewsBasedOnBooleanValue(oI, PrpYesNo, pP, YesNo)
                    End If
                    section.Items.Add(Item)
                Next
            Next

            ' Warnings.
            If Obj.Count = 0 Then ReportWarning(String.Format("Row {0}: missing Object", row.Index + 1))
            ' An empty property list in column 4 produces no items for the row and only this
            ' warning.
            If PrpBoolean.Count = 0 Then ReportWarning(String.Format("Row {0}: missing Yes/No Property", row.Index + 1))

            Success = True
        Catch Exc As Exception
            IgnoreException(row.Index + 1, Exc)
            Success = False
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Creates exactly one MoveAndRotate item per row, with no object list and no variable
    ''' replacement. The five cells from column index 2 are passed on as text, together with the
    ''' target and asNeed flag chosen by the caller.
    ''' </summary>
    Private Shared Function MoveAndRotate(row As Infragistics.Documents.Excel.WorksheetRow,
                                          section As Template.TemplateSection.MoveAndRotate,
                                          target As MoveAndRotateTarget,
                                          asNeed As Boolean,
                                          localizedStrings As Dictionary(Of String, String)
                                          ) As Boolean

        Dim Success As Boolean

        Try
            ' Get the cell values.
            Dim Fr As String = GetCellValue(row.Cells(2), True, localizedStrings)
            Dim FrY As String = GetCellValue(row.Cells(3), True, localizedStrings)
            Dim FrZ As String = GetCellValue(row.Cells(4), True, localizedStrings)
            Dim Ax As String = GetCellValue(row.Cells(5), True, localizedStrings)
            Dim An As String = GetCellValue(row.Cells(6), True, localizedStrings)

            ' Create a template-item.
            Dim Item = New TemplateItem.MoveAndRotate(Fr, FrY, FrZ, Ax, An, target, asNeed)
            section.Items.Add(Item)

            Success = True
        Catch Exc As Exception
            ' A failing row adds no item, because the item is added only after its constructor
            ' returns.
            IgnoreException(row.Index + 1, Exc)
            Success = False
        End Try

        Return Success
    End Function

End Class

End Namespace
