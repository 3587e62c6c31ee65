' Writes colour and transparency styles into the IFC model being built through the engine's sdai
' calls, and links them to instances that were already exported. ExportStyles scans in-scope rows
' and keeps those whose instance is in _instanceIds and whose style chain has a Rendering entry.
' It groups their references by distinct colour/transparency pair. CreateSurfaceStyle builds one
' presentation style assignment per pair, and CreateStyledItems then attaches it to the rows that
' TryGetStyleRows finds behind each grouped reference. _instanceIds must already map row keys to
' instance handles before ExportStyles runs.
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

#Region "Declarations - Members"

    'DataCube 

    'DataBase Instancies

#End Region

#Region "Methods"

    Friend Sub ExportStyles()

        ' Maps each style key to the row references that will receive it. A key is added here for
        ' every pair that reaches grouping, even when its surface style failed, but only keys in
        ' styleInstances are used at the end.
        Dim rowReferences As New Dictionary(Of ReferenceStyles.ReferenceStyle, List(Of ReferenceValue))                    'References to be analysed = uniqueValue
        ' Maps each style key to its presentation style assignment handle, so a pair is written
        ' once no matter how many rows share it.
        Dim styleInstances As New Dictionary(Of ReferenceStyles.ReferenceStyle, Long)

        ' Declared outside the loops and reused; it holds the row reached through
        ' S_73ItemStyleName for the current row when that lookup succeeds.
        Dim __rowLayer As Row = Nothing
        For Each tableView In _modelView.InScopeTables
            For Each rowView In tableView.InScopeRows
                Dim isReferencedRow As Boolean
                ' A row that points at another row through S_73ItemStyleName is styled through
                ' that referenced row. The referenced row must have an exported instance and its
                ' own style chain must contain a Rendering entry; otherwise the row is skipped.
                If rowView.ModelRow.Helper.TryGetReferencedRow("S_73ItemStyleName", __rowLayer) Then
                    If _instanceIds.ContainsKey(__rowLayer.KeyValue) Then
                        If HasNamedStyle(__rowLayer) Then
                            isReferencedRow = True
                        Else
                            Continue For
                        End If
                    Else
                        Continue For
                    End If
                Else
                    ' Without such a reference, the row itself must be exported and pass
                    ' HasNamedStyle.
                    If _instanceIds.ContainsKey(rowView.KeyValue) Then
                        If HasNamedStyle(rowView.ModelRow) Then
                            isReferencedRow = False
                        Else
                            Continue For
                        End If
                    Else
                        Continue For
                    End If
                End If

                Dim uniqueValue As ReferenceStyles.ReferenceStyle
                Dim unstyleValue As Long

                'Iterate through Rows to setup new Collection of unique Values 
                If rowView.HasAppearance3DOverride OrElse rowView.HasAppearance3DParent Then

                    ' Only rows with a 3D appearance override or parent get here. Both colour and
                    ' transparency must resolve, or the row is dropped.
                    Dim RGBColor As System.Drawing.Color = Nothing
                    Dim Transparency As Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Transparency = Nothing
                    If rowView.TryGetAppearance3DColor(RGBColor) AndAlso rowView.TryGetAppearance3DTransparency(Transparency) Then

                        ' Rows share one style only as far as ReferenceStyle values compare equal
                        ' as dictionary keys.
                        uniqueValue = New ReferenceStyles.ReferenceStyle(RGBColor, Transparency)

                        'Add Entry to dictionary
                        If styleInstances.ContainsKey(uniqueValue) = False Then
                            ' On failure the pair is not recorded, so the next row with the same
                            ' pair tries to create it again.
                            If CreateSurfaceStyle(uniqueValue, unstyleValue) Then
                                styleInstances.Add(uniqueValue, unstyleValue)
                            Else
                                Application.ReportWarning("Proceed with next Appearance")
                            End If
                        End If

                    Else : Continue For
                    End If

                    If rowReferences.ContainsKey(uniqueValue) = False Then
                        rowReferences.Add(uniqueValue, New List(Of ReferenceValue))
                    End If

                    If isReferencedRow Then
                        Dim referencedKey = __rowLayer.KeyValue
                        ' Many rows can point at the same referenced row; the RowKey check keeps
                        ' one reference per referenced row in each style's list. Direct rows are
                        ' added without this check.
                        If Not rowReferences(uniqueValue).Exists(Function(r) r.RowKey.Value.Equals(referencedKey)) Then
                            rowReferences(uniqueValue).Add(__rowLayer.Reference)
                        End If
                    Else
                        rowReferences(uniqueValue).Add(rowView.Reference)
                    End If

                End If

            Next
        Next

        ' Every key in styleInstances also has a list in rowReferences, because each successful
        ' Add is followed by the list creation above, so this lookup finds an entry.
        For Each styleKey In styleInstances.Keys
            CreateStyledItems(styleKey, rowReferences(styleKey), styleInstances)
        Next

    End Sub

    ''' <summary>
    ''' Builds the chain colour RGB, surface style shading, surface style, presentation style
    ''' assignment, and returns the last handle in instance. The result is False only when that
    ''' final handle is 0.
    ''' </summary>
    Friend Function CreateSurfaceStyle(ByVal style As ReferenceStyles.ReferenceStyle, ByRef instance As Long) As Boolean
        Dim AguerisColour As Long
        Dim shadingStyle As Long
        Dim transparencyColour As Long
        Dim stylesAggregate As Long

        AguerisColour = Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IFCCOLOURRGB")
        ' Channels are scaled from 0–255 to 0–1; for example, R = 128 gives 128 / 255 ≈ 0.502.
        Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiPutAttrBN(AguerisColour, "Red", Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiREAL, GetPinnedAddress(style.Color.R / 255))
        Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiPutAttrBN(AguerisColour, "Green", Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiREAL, GetPinnedAddress(style.Color.G / 255))
        Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiPutAttrBN(AguerisColour, "Blue", Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiREAL, GetPinnedAddress(style.Color.B / 255))

        shadingStyle = Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IFCSURFACESTYLESHADING")
        Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiPutAttrBN(shadingStyle, "SurfaceColour", Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiINSTANCE, AguerisColour)

        ' The stored value is inverted before writing, so 0.25 becomes 0.75. Values outside 0 to 1
        ' are reported and written as 0.0 instead.
        If style.Transparency.Value < 0 OrElse style.Transparency.Value > 1 Then
            Application.ReportWarning("Invalid transparency value: " & style.Transparency.Value.ToString())
            Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiPutAttrBN(shadingStyle, "Transparency", Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiREAL, GetPinnedAddress(0.0))
        Else
            Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiPutAttrBN(shadingStyle, "Transparency", Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiREAL, GetPinnedAddress(1 - style.Transparency.Value))
        End If

        Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiPutAttrBN(shadingStyle, "Side", Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiENUM, GetUtf8Address("BOTH"))

        transparencyColour = Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IFCSURFACESTYLE")
        Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiPutAttrBN(transparencyColour, "Side", Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiENUM, GetUtf8Address("BOTH"))

        ' The shading goes into the surface style's Styles aggregate, and the surface style then
        ' goes into the assignment's Styles aggregate below; stylesAggregate is reused for both.
        stylesAggregate = Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiCreateAggrBN(transparencyColour, "Styles")
        Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiAppend(stylesAggregate, Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiINSTANCE, shadingStyle)

        instance = Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IFCPRESENTATIONSTYLEASSIGNMENT")
        stylesAggregate = Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiCreateAggrBN(instance, "Styles")
        Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiAppend(stylesAggregate, Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiINSTANCE, transparencyColour)

        If instance = 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Creates one IFCSTYLEDITEM per target row. Each reference must have an exported instance and
    ''' must yield style rows through TryGetStyleRows. Each such row that is itself exported gets an
    ''' item whose Styles hold Instancies(style) and whose Item is that row's instance. References
    ''' whose chain lacks S_731Styles are skipped without a warning.
    ''' </summary>
    Friend Sub CreateStyledItems(ByVal style As ReferenceStyles.ReferenceStyle, ByVal rows As List(Of ReferenceValue), ByVal Instancies As Dictionary(Of ReferenceStyles.ReferenceStyle, Long))

        Dim rvs As RowCollection = Nothing


        Dim x_Transition As Long
        Dim x_Styles As Long

        For Each rItem In rows
            If _instanceIds.ContainsKey(rItem.RowKey.Value) AndAlso TryGetStyleRows(rItem, rvs) Then
                For Each rRowItem In rvs
                    If _instanceIds.ContainsKey(rRowItem.KeyValue) Then
                        x_Transition = Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IFCSTYLEDITEM")
                        x_Styles = Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiCreateAggrBN(x_Transition, "Styles")
                        Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiAppend(x_Styles, Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiINSTANCE, Instancies(style))
                        Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiPutAttrBN(x_Transition, "Item", Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine.sdaiINSTANCE, _instanceIds(rRowItem.KeyValue))

                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Follows reference to its table row, then S_73ItemStyleName to a style row, then S_331Items.
    ''' The first entry named Rendering (case ignored) that also has S_731Styles references supplies
    ''' styleRows. A Rendering entry without them does not stop the search, and styleRows is left
    ''' unchanged when False is returned.
    ''' </summary>
    Friend Function TryGetStyleRows(ByVal reference As ReferenceValue, ByRef styleRows As RowCollection) As Boolean

        Dim Layer As String = ""
        Dim layerstyle As Row = Nothing
        Dim StyleRenderer As RowCollection = Nothing
        Dim rRow As Row = Nothing
        Dim r2Rows As RowCollection = Nothing

        If _model.Helper.TryGetTableRow(reference, rRow) Then
            If rRow.Helper.TryGetReferencedRow("S_73ItemStyleName", layerstyle) = False Then Return False
        Else
            Return False
        End If

        If layerstyle.Helper.TryGetReferencedRows("S_331Items", StyleRenderer) Then
            For Each Styler In StyleRenderer
                If Styler.Helper.TryGetString("S_73Name", Layer) AndAlso Layer.Equals("Rendering", StringComparison.OrdinalIgnoreCase) Then

                    r2Rows = Nothing
                    If Styler.Helper.TryGetReferencedRows("S_731Styles", r2Rows) Then

                        styleRows = r2Rows

                        Return True

                    End If

                End If

            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Walks the same chain as TryGetStyleRows but only asks whether a Rendering entry exists,
    ''' without requiring S_731Styles. A row can therefore pass here and still yield no styled items
    ''' later.
    ''' </summary>
    Friend Function HasNamedStyle(ByVal row As Row) As Boolean

        Dim Layer As String = ""
        Dim layerstyle As Row = Nothing
        Dim StyleRenderer As RowCollection = Nothing
        If row.Helper.TryGetReferencedRow("S_73ItemStyleName", layerstyle) Then
            If layerstyle.Helper.TryGetReferencedRows("S_331Items", StyleRenderer) Then
                For Each Styler In StyleRenderer
                    If Styler.Helper.TryGetString("S_73Name", Layer) AndAlso Layer.Equals("Rendering", StringComparison.OrdinalIgnoreCase) Then
                        Return True
                    End If
                Next
            End If
        End If

        Return False
    End Function


#End Region

End Class
End Namespace
