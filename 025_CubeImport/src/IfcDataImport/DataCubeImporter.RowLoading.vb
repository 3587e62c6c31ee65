' Turns instances read through the IFC engine into rows of three data-cube tables: coordinate
' points, property-like compositions and entity rows. Each loader checks a resource flag, counts
' the object, then maps the instance's STEP line number to its row in RowsByLine. Points and
' compositions that match earlier ones by value reuse the existing row. References to other
' instances are not resolved here: each target is passed to ImportInstance, and then a
' CellKeyIndex carrying the target's line number is queued in PendingLinks. MakeUniqueKey and
' GuidToKey produce string keys that avoid collisions with a given dictionary.
Option Strict Off
Option Explicit On
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Imports NKA3P2Gd7A4kUHKqD8
Imports CubeImport
Imports CellIndexing


Namespace IfcDataImport

    Partial Friend Class DataCubeImporter
        Implements IWithProgressReporting

        ''' <summary>
        ''' Deferred references collected by the loaders below. Each entry names the column, row and
        ''' table that will hold the reference, plus the STEP line number of the referenced
        ''' instance, the same number used as a RowsByLine key.
        ''' </summary>
        Private PendingLinks As List(Of CellKeyIndex)

        ''' <summary>
        ''' Reads the coordinate aggregate of a point instance and gives its line number a row in
        ''' GeometryTable, sharing rows between points that RowsByPoint already holds.
        ''' </summary>
        Private Sub LoadGeometry(ByVal nRowObject As Long)

            Dim iList As Long
            Dim pointCount As Long
            Dim longValue As Long
            Dim isList As Long
            Dim pointList As DoubleValueList
            Dim mDstrPoints As Geometry.Point3DDouble
            Dim vValue As Double
            Dim rowPointsValues As Row

            ' When the flag check fails, the method returns before ObjectCount is touched; a zero
            ' handle, by contrast, is still counted.
            If Not HiddenStrings.StringResources.TestFlag(364) Then
                Exit Sub
            End If

            ObjectCount += 1

            If nRowObject = 0 Then
                Exit Sub
            End If

            ' STEP line number of the instance, used as the key under which this row is found in
            ' RowsByLine.
            longValue = IfcEngine.internalGetP21Line(nRowObject)
            iList = 0
            pointCount = 0
            IfcEngine.sdaiGetAttrBN(nRowObject, CoordinatesColumn.Name, IfcEngine.sdaiAGGR, isList)
            pointCount = IfcEngine.sdaiGetMemberCount(isList)
            pointList = New DoubleValueList(CInt(pointCount))

            'add its coordinates
            For iList = 0 To pointCount - 1
                ' Reset on each pass so that a read which leaves vValue untouched adds 0 rather
                ' than the previous coordinate.
                vValue = 0
                IfcEngine.engiGetAggrElement(isList, iList, IfcEngine.sdaiREAL, vValue)
                pointList.AddItem(vValue)
            Next

            mDstrPoints = Nothing
            ' Only 2 or 3 coordinates make a point. With any other count, for example 1 or 4, no
            ' row is created and the line number gets no RowsByLine entry.
            If pointCount = 2 Then
                mDstrPoints = New Geometry.Point3DDouble(pointList.Items(0), pointList.Items(1))
            ElseIf pointCount = 3 Then
                mDstrPoints = New Geometry.Point3DDouble(pointList.Items(0), pointList.Items(1), pointList.Items(2))
            End If

            If mDstrPoints IsNot Nothing Then
                ' A point matching an earlier key, such as a second (0, 0, 0), maps its line
                ' number to the row already created instead of adding another.
                If RowsByPoint.ContainsKey(mDstrPoints) Then
                    RowsByLine.Add(longValue, RowsByPoint(mDstrPoints))
                Else
                    rowPointsValues = GeometryTable.Rows.Add()
                    ' The cell stores the coordinate list itself rather than the Point3DDouble, so
                    ' a 2D point keeps exactly two values.
                    rowPointsValues.Cells.Add(CoordinatesColumn.Key, pointList)

                    RowsByLine.Add(longValue, rowPointsValues)
                    RowsByPoint.Add(mDstrPoints, rowPointsValues)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Builds a composition from name, label, typed value and parent instance, and reuses an
        ''' existing MainTable row when all four match an earlier instance.
        ''' </summary>
        Private Sub LoadRowAttributes(ByVal nRowObject As Long)

            Dim lineNumber As Long
            Dim rowPropertyGroupComposition As Row
            Dim vValue As Long
            Dim doubleValue As Double
            Dim vAttr As Long
            Dim pPropertyGroupLabel As String
            Dim pPropertyValue As Object
            Dim pPropertyGroupName As String
            Dim key As ObjectKey
            Dim vParent As Long
            Dim vTextPointer As Long
            Dim attrType As Long
            Dim link As CellKeyIndex
            Dim textValue As String
            Dim logicalText As String
            Dim charValue As Char

            If Not HiddenStrings.StringResources.TestFlag(368) Then
                Exit Sub
            End If

            ObjectCount += 1

            If nRowObject = 0 Then
                Exit Sub
            End If

            lineNumber = IfcEngine.internalGetP21Line(nRowObject)
            pPropertyGroupName = String.Empty
            pPropertyGroupLabel = String.Empty
            pPropertyValue = Nothing
            vParent = 0

            pPropertyGroupName = ClassificationWriter.ReadNamedAttribute(nRowObject, NameColumn.Name, IncludeDerived)
            pPropertyGroupLabel = ClassificationWriter.ReadNamedAttribute(nRowObject, LabelColumn.Name, IncludeDerived)

            ' A zero vParent means no parent link is queued below. The handle is also part of the
            ' dedup key, so identical compositions under different parents get separate rows.
            IfcEngine.sdaiGetAttrBN(nRowObject, ParentColumn.Name, IfcEngine.sdaiINSTANCE, vParent)
            vAttr = 0
            vValue = 0
            doubleValue = 0
            ' The value is read as an SDAI ADB, whose type decides below how it is unpacked. With
            ' no ADB, pPropertyValue stays Nothing and no value cell is written.
            IfcEngine.sdaiGetAttrBN(nRowObject, ValueColumn.Name, sdaiADB, vAttr)

            If vAttr <> 0 Then
                attrType = IfcEngine.sdaiGetADBType(vAttr)
                Select Case attrType
                    ' Boolean text is matched against two resource strings. Any other text leaves
                    ' the value Nothing, so the row gets no value cell.
                    Case sdaiBOOLEAN
                        IfcEngine.sdaiGetADBValue(vAttr, sdaiUNICODE, vTextPointer)
                        textValue = ClassificationWriter.UnicodePointerToString(vTextPointer)
                        If textValue = HiddenStrings.StringResources.GetString(42540) Then
                            pPropertyValue = False
                        ElseIf textValue = HiddenStrings.StringResources.GetString(42550) Then
                            pPropertyValue = True
                        End If

                    Case sdaiENUM 'get enumeration
                        charValue = "."c
                        textValue = String.Empty
                        IfcEngine.sdaiGetADBValue(vAttr, sdaiENUM, vValue)
                        textValue = ClassificationWriter.AnsiPointerToString(vValue)
                        ' Enumeration text arrives wrapped in STEP dots; trimming both ends turns
                        ' .ELEMENT. into ELEMENT.
                        textValue = textValue.TrimEnd(charValue)
                        textValue = textValue.TrimStart(charValue)
                        pPropertyValue = textValue

                    Case sdaiINTEGER
                        IfcEngine.sdaiGetADBValue(vAttr, sdaiINTEGER, vValue)
                        pPropertyValue = vValue

                    ' Unlike the boolean case, unrecognised logical text is reported as a warning
                    ' and falls back to Unknown, so a logical ADB always yields a value.
                    Case sdaiLOGICAL
                        IfcEngine.sdaiGetADBValue(vAttr, sdaiUNICODE, vValue)
                        logicalText = ClassificationWriter.UnicodePointerToString(vValue)
                        If logicalText = HiddenStrings.StringResources.GetString(42560) Then
                            pPropertyValue = LogicalType.[True]
                        ElseIf logicalText = HiddenStrings.StringResources.GetString(42570) Then
                            pPropertyValue = LogicalType.[False]
                        ElseIf logicalText = HiddenStrings.StringResources.GetString(42580) Then
                            pPropertyValue = LogicalType.Unknown
                        Else
                            Belritro.simplebim.Developer.Core.Application.ReportWarning(CStr(String.Format(HiddenStrings.StringResources.GetString(42590), logicalText, HiddenStrings.StringResources.GetString(42668), HiddenStrings.StringResources.GetString(42696))))
                            pPropertyValue = LogicalType.Unknown
                        End If

                    Case sdaiREAL
                        IfcEngine.sdaiGetADBValue(vAttr, IfcEngine.sdaiREAL, doubleValue)
                        pPropertyValue = doubleValue

                    Case sdaiSTRING
                        ' Plain and unicode strings go through different helpers, but both honour
                        ' IncludeDerived.
                        pPropertyValue = ClassificationWriter.ReadAdbText(vAttr, IncludeDerived)

                    Case sdaiUNICODE
                        pPropertyValue = ClassificationWriter.ReadAdbValueText(vAttr, IncludeDerived)

                End Select
            End If

            ' Duplicates are detected by this four-part key. A later instance with the same key
            ' only has its line number mapped to the existing row, and no further parent link is
            ' queued for it.
            key = New ObjectKey(pPropertyGroupName, pPropertyGroupLabel, pPropertyValue, vParent)
            If RowsByKey.ContainsKey(key) Then
                RowsByLine.Add(lineNumber, RowsByKey(key))
                Exit Sub
            End If

            'this composition doesn't exist
            'it must be created
            rowPropertyGroupComposition = MainTable.Rows.Add()
            rowPropertyGroupComposition.Cells.Add(NameColumn.Key, pPropertyGroupName)
            rowPropertyGroupComposition.Cells.Add(LabelColumn.Key, pPropertyGroupLabel)

            ' Each branch passes the ADB's type path as the third argument, so the cell records
            ' that path alongside the value.
            If TypeOf pPropertyValue Is String Then
                rowPropertyGroupComposition.Cells.Add(ValueColumn.Key, CStr(pPropertyValue), ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(vAttr, 0)))
            ElseIf TypeOf pPropertyValue Is Double Then
                rowPropertyGroupComposition.Cells.Add(ValueColumn.Key, CDbl(pPropertyValue), ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(vAttr, 0)))
            ElseIf TypeOf pPropertyValue Is Long Then
                ' Integers are held as Long and narrowed with CInt here, where a value outside the
                ' Int32 range throws OverflowException.
                rowPropertyGroupComposition.Cells.Add(ValueColumn.Key, CInt(pPropertyValue), ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(vAttr, 0)))
            ElseIf TypeOf pPropertyValue Is Boolean Then
                rowPropertyGroupComposition.Cells.Add(ValueColumn.Key, CBool(pPropertyValue), ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(vAttr, 0)))
            ElseIf TypeOf pPropertyValue Is LogicalType Then
                rowPropertyGroupComposition.Cells.Add(ValueColumn.Key, CType(pPropertyValue, LogicalType), ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(vAttr, 0)))
            End If

            ' ImportInstance is called for the parent before the link is queued. When it returns
            ' False, the link is dropped, but the row itself is still kept.
            If vParent <> 0 AndAlso ImportInstance(vParent, ResolveTable(vParent)) Then
                link = New CellKeyIndex(ParentColumn.Key, rowPropertyGroupComposition.Key, rowPropertyGroupComposition.Table.Key)
                link.SetCurrentId(IfcEngine.internalGetP21Line(vParent))
                PendingLinks.Add(link)
            End If

            ' Both maps are filled only after the cells and link are in place, so an exception
            ' above leaves neither map pointing at the partly built row.
            RowsByLine.Add(lineNumber, rowPropertyGroupComposition)
            RowsByKey.Add(key, rowPropertyGroupComposition)

        End Sub

        ''' <summary>
        ''' Creates one SecondaryTable row per non-zero instance, with no deduplication, and fills
        ''' flag, code, numeric values and queued references.
        ''' </summary>
        Private Sub LoadEntityRows(ByVal nRowObject As Long)

            Dim lineNumber As Long
            Dim rowEntity As Row
            Dim vFlag As Long
            Dim flagText As String
            Dim vCode As Long
            Dim codeText As String
            Dim charValue As Char
            Dim vInstance As Long
            Dim iList As Long
            Dim nSizeOfList As Long
            Dim vMember As Long
            Dim doubleValue As Double
            Dim vReference As Long
            Dim link As CellKeyIndex

            If Not HiddenStrings.StringResources.TestFlag(372) Then
                Exit Sub
            End If

            ObjectCount += 1
            rowEntity = Nothing

            If nRowObject = 0 Then
                Exit Sub
            End If

            lineNumber = IfcEngine.internalGetP21Line(nRowObject)
            ' The row is mapped to its line number before any attribute is read, so every non-zero
            ' instance gets a row even when all its attributes are empty.
            rowEntity = SecondaryTable.Rows.Add()
            RowsByLine.Add(lineNumber, rowEntity)

            IfcEngine.sdaiGetAttrBN(nRowObject, FlagColumn.Name, sdaiUNICODE, vFlag)
            flagText = ClassificationWriter.UnicodePointerToString(vFlag)
            ' Flag text matching neither resource string adds no flag cell.
            If flagText = HiddenStrings.StringResources.GetString(42738) Then
                rowEntity.Cells.Add(FlagColumn.Key, False)
            ElseIf flagText = HiddenStrings.StringResources.GetString(42748) Then
                rowEntity.Cells.Add(FlagColumn.Key, True)
            End If
            charValue = "."c

            vCode = 0
            IfcEngine.sdaiGetAttrBN(nRowObject, CodeColumn.Name, sdaiUNICODE, vCode)
            codeText = ClassificationWriter.UnicodePointerToString(vCode)
            ' A null code leaves the cell out. Otherwise surrounding dots are trimmed, as for
            ' enumeration values.
            If codeText IsNot Nothing Then
                codeText = codeText.TrimEnd(charValue)
                codeText = codeText.TrimStart(charValue)
                rowEntity.Cells.Add(CodeColumn.Key, codeText)
            End If

            vInstance = 0
            IfcEngine.sdaiGetAttrBN(nRowObject, ContainerColumn.Name, IfcEngine.sdaiINSTANCE, vInstance)
            ' Same pattern as the parent link: the container is imported first, and the link is
            ' queued only if ImportInstance succeeds.
            If vInstance <> 0 AndAlso ImportInstance(vInstance, Me.ResolveTable(vInstance)) Then
                link = New CellKeyIndex(ContainerColumn.Key, rowEntity.Key, SecondaryTable.Key)
                link.SetCurrentId(IfcEngine.internalGetP21Line(vInstance))
                PendingLinks.Add(link)
            End If

            vMember = 0
            doubleValue = 0
            vReference = 0
            iList = 0
            nSizeOfList = 0
            ' Members of this aggregate are either typed values or instance references. A non-zero
            ' ADB holding a real becomes a NumberColumn cell; a zero ADB handle makes the code
            ' reread the same element as an instance and queue a SubReferenceColumn link.
            IfcEngine.sdaiGetAttrBN(nRowObject, HiddenStrings.StringResources.GetString(42758), IfcEngine.sdaiAGGR, vInstance)
            nSizeOfList = IfcEngine.sdaiGetMemberCount(vInstance)
            For iList = 0 To nSizeOfList - 1
                vMember = 0
                IfcEngine.engiGetAggrElement(vInstance, iList, sdaiADB, vMember)
                If vMember <> 0 Then
                    ' A zero return means the ADB did not yield a real, and the member is skipped
                    ' without a cell.
                    If IfcEngine.sdaiGetADBValue(vMember, IfcEngine.sdaiREAL, doubleValue) <> 0 Then
                        rowEntity.Cells.Add(NumberColumn.Key, doubleValue, ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(vMember, 0)))
                    End If
                Else
                    IfcEngine.engiGetAggrElement(vInstance, iList, IfcEngine.sdaiINSTANCE, vReference)
                    If vReference <> 0 AndAlso ImportInstance(vReference, ResolveTable(vReference)) Then
                        link = New CellKeyIndex(SubReferenceColumn.Key, rowEntity.Key, SecondaryTable.Key)
                        link.SetCurrentId(IfcEngine.internalGetP21Line(vReference))
                        PendingLinks.Add(link)
                    End If
                End If
            Next

            vMember = 0
            doubleValue = 0
            vReference = 0
            iList = 0
            nSizeOfList = 0
            ' The second aggregate is handled the same way, writing to SecondaryNumberColumn and
            ' ChildReferenceColumn instead.
            IfcEngine.sdaiGetAttrBN(nRowObject, HiddenStrings.StringResources.GetString(42772), IfcEngine.sdaiAGGR, vInstance)
            nSizeOfList = IfcEngine.sdaiGetMemberCount(vInstance)
            For iList = 0 To nSizeOfList - 1
                vMember = 0
                IfcEngine.engiGetAggrElement(vInstance, iList, sdaiADB, vMember)
                If vMember <> 0 Then
                    If IfcEngine.sdaiGetADBValue(vMember, IfcEngine.sdaiREAL, doubleValue) <> 0 Then
                        rowEntity.Cells.Add(SecondaryNumberColumn.Key, doubleValue, ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(vMember, 0)))
                    End If
                Else
                    IfcEngine.engiGetAggrElement(vInstance, iList, IfcEngine.sdaiINSTANCE, vReference)
                    If vReference <> 0 AndAlso ImportInstance(vReference, Me.ResolveTable(vReference)) Then
                        link = New CellKeyIndex(ChildReferenceColumn.Key, rowEntity.Key, SecondaryTable.Key)
                        link.SetCurrentId(IfcEngine.internalGetP21Line(vReference))
                        PendingLinks.Add(link)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Returns key unchanged when it is free. Otherwise it draws GUID-based keys, recursing
        ''' until one is absent. The result is not added to existingKeys, so the caller must add it
        ''' before the next call, or two calls with the same key may return the same value.
        ''' </summary>
        Private Function MakeUniqueKey(ByRef key As String, ByRef existingKeys As Dictionary(Of String, String)) As String
            If existingKeys.ContainsKey(key) Then
                Return MakeUniqueKey(GuidToKey(Guid.NewGuid()), existingKeys)
            End If
            Return key
        End Function

        ''' <summary>
        ''' Converts a Guid to the string form produced by the IFC2x3 library's GetIfcGuid.
        ''' MakeUniqueKey passes a fresh Guid.NewGuid value on each call.
        ''' </summary>
        Private Function GuidToKey(ByRef value As Guid) As String
            Return Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Functions.GetIfcGuid(value)
        End Function

    End Class

End Namespace
