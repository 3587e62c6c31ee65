' Builds a lookup table of geometry type strings and links each row of the model's geometry tables
' to it. ApplyInternal first creates the lookup table with one string column. It then scans the
' tables that carry a chosen classification, adds a string column to each, and passes each row to
' AddTypeValue. AddTypeValue follows the row's references to one type string. When it finds one,
' it writes that string into a new lookup row and into the source row's added column. The
' GeometryTypeClassification field is set while the lookup table is created, so it is Nothing
' until ApplyInternal has run.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Libraries

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
Public Class GeometryTypesTemplate : Implements ITemplateModule
    ''' <summary>
    ''' Set by CreateGeometrySerialsTypeTable and read by AddSerialsColumnClassification; both the
    ''' lookup table and any column passed there are tagged with this same classification.
    ''' </summary>
    Private GeometryTypeClassification As SemanticClassification
#Region "Constructor"
    Public Sub New()
    End Sub
#End Region
#Region "ITemplateModule Interface Implementation"
    Public ReadOnly Property Guid As System.Guid Implements ITemplateModule.Guid
        Get
            ' A new Guid is built from the same literal on each call, so every read returns an
            ' equal value.
            Return New System.Guid("555EBDA9-BC3E-4ED7-B8BB-FC396D71ABBB")
        End Get
    End Property
    Public ReadOnly Property Name As String Implements ITemplateModule.Name
        Get
            Return "Geometry Types"
        End Get
    End Property
    Public ReadOnly Property Description As String Implements ITemplateModule.Description
        Get
            Return "Creates a new table with containing the IFC geometry types and link each table row with a corresponding geometry model type table row."
        End Get
    End Property
    Public ReadOnly Property Enabled As Boolean Implements ITemplateModule.Enabled
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property Image As Bitmap Implements ITemplateModule.Image
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Both Apply overloads run the same work; this one only takes the model out of the view.
    ''' </summary>
    Public Sub Apply(modelView As ModelView) Implements ITemplateModule.Apply
        ApplyInternal(modelView.Model)
    End Sub
    ''' <summary>
    ''' Lets code in the same assembly apply the template to a Model directly, with no ModelView.
    ''' </summary>
    Friend Sub Apply(ByVal o As Model)
        ApplyInternal(o)
    End Sub
    Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule.ModelChanged
        Get
            ' Apply adds a table, columns, rows and cells, so the model and view flags report
            ' True, while reference geometry is left untouched.
            Return True
        End Get
    End Property

    Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule.ModelViewChanged
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule.ReferenceGeometryChanged
        Get
            Return False
        End Get
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' Runs the whole template: create the lookup table, resolve the filter keys, then fill the
    ''' values table by table and row by row.
    ''' </summary>
    Private Sub ApplyInternal(ByVal ModelBase As Model)
        Dim CStypeTable As Table = Nothing
        Dim GeometryRow As Row = Nothing
        Dim Serial As IdentityBase = Nothing
        Dim SerialTableClassificationKey As ClassificationKey = Nothing
        Dim MSIdentityTypeExtractionKey As ClassificationKey = Nothing
        Dim SerialGeometryModelTemplate As SemanticIdentity = Nothing
        ' The lookup table is created before the scan, so it exists even when no source table
        ' matches.
        CStypeTable = CreateGeometrySerialsTypeTable(ModelBase)
        Dim GeometryTable As Table
        Dim GeometryClassificationName As String = IFC4.Classifications.GetInheritanceHierarchyKey("UNRESOLVED_8562")
        ' The first key chooses which tables receive a new column; the second key and the identity
        ' below decide whether their rows are then given values.
        SerialTableClassificationKey = ModelBase.Cube.Classifications(GeometryClassificationName).Key
        Dim TypeClassificationName As String = IFC4.Classifications.GetInheritanceHierarchyKey("UNRESOLVED_17348")
        MSIdentityTypeExtractionKey = ModelBase.Cube.Classifications(TypeClassificationName).Key
        Serial = ModelBase.Cube.Identities("UNRESOLVED_4798")
        SerialGeometryModelTemplate = DC.Identities.GetIdentity("common_type", ModelBase)
        For Each GeometryTable In ModelBase.Tables
            ' Filter tables by classification
            If GeometryTable.Classifications.Contains(SerialTableClassificationKey) Then
                ' Add column for the geometry type
                Dim TypeColumn As ColumnBase = GeometryTable.Columns.Add(SerialGeometryModelTemplate, ColumnType.String)
                ' Each matching table gets the column even if no row yields a value, and in that
                ' case the column stays empty.
                For Each GeometryRow In GeometryTable.Rows
                    ' Both tests read the table, not the row, so they give the same result for
                    ' every row of a table. Both branches make the same call.
                    If GeometryTable.Classifications.Contains(MSIdentityTypeExtractionKey) Then
                        AddTypeValue(CStypeTable, TypeColumn, GeometryRow, ModelBase)
                    ElseIf GeometryTable.Identities.Contains(Serial.Key) Then
                        AddTypeValue(CStypeTable, TypeColumn, GeometryRow, ModelBase)
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Creates the lookup table, tags it with the template classification and gives it its single
    ''' string column.
    ''' </summary>
    Private Function CreateGeometrySerialsTypeTable(ByVal o As Model) As Table
        Dim IsoGeometryTemplate As SemanticIdentity = DC.Identities.GetIdentity("iso_geometry_types", o)
        Dim CsTable As Table = o.Tables.Add(IsoGeometryTemplate)
        ' This assignment is what later calls to AddSerialsColumnClassification depend on.
        GeometryTypeClassification = DC.Classifications.GetClassificationIdentity(DC.Classifications.KEY_ADDEDFROMTEMPLATE, o)
        CsTable.Classifications.Add(GeometryTypeClassification)
        'Necessity of following Column is questionable because table includes only one column. So tdoes not tell the user anything but it simplifies existeing utilities as we do not have to 
        'tedious handling table with just a row and no column
        Dim SerialTypeTemplate As SemanticIdentity = DC.Identities.GetIdentity("common_type", o)
        CsTable.Columns.Add(SerialTypeTemplate, ColumnType.String)
        Return CsTable
    End Function
    ''' <summary>
    ''' Follows the row's "{common_type}" reference to a list of type values, then each value's
    ''' "{has_iso_type}" list. A list of exactly one entry is classified by the identities of its
    ''' row's table; a list of any other length takes a fixed fallback string.
    ''' </summary>
    Private Sub AddTypeValue(ByVal targetGeometryTypeTable As Table, ByVal GeometryTypeSerialCsColumn As ColumnBase, ByVal GeometryModelTypeRow As Row, ByVal ModelBase As Model)
        Dim ctypeValue As ReferenceValue = Nothing
        Dim csTypeValue As String = String.Empty
        Dim typeColumn As ColumnBase = Nothing
        Dim typeIdentifier As ReferenceValue = GeometryModelTypeRow.Helper.GetReferenceValue("{common_type}")
        If typeIdentifier IsNot Nothing Then
            Dim TypeValueList As ReferenceValueList = ModelBase.Helper.GetReferencedReferenceListValue(typeIdentifier, "{common_type}")
            If TypeValueList IsNot Nothing Then
                ' csTypeValue is overwritten by each entry that assigns it, so the last assigning
                ' entry wins. With entries [one-item list, three-item list], the fallback from the
                ' second entry is the final value.
                For Each typeValue As ReferenceValue In TypeValueList
                    Dim geometryTypeValue As ReferenceValueList = ModelBase.Helper.GetReferencedReferenceListValue(typeValue, "{has_iso_type}")
                    If geometryTypeValue IsNot Nothing Then
                        If geometryTypeValue.Count = 1 Then
                            Dim TypeRow As Row = ModelBase.Helper.GetTableRow(geometryTypeValue.First)
                            With TypeRow.Table.Identities
                                If .Contains("{multi_shape_types}") Then
                                    ' Within this branch, the table identities of the row behind
                                    ' "{text}" choose among three constants. If "{text}" is
                                    ' Nothing, the value is left as it was.
                                    ctypeValue = TypeRow.Helper.GetReferenceValue("{text}")
                                    If ctypeValue IsNot Nothing Then
                                        Dim IsoTypeRow As Row = ModelBase.Helper.GetTableRow(ctypeValue)
                                        If IsoTypeRow.Table.Identities.Contains("UNRESOLVED_17672") Then
                                            csTypeValue = "UNRESOLVED_17742"
                                        ElseIf IsoTypeRow.Table.Identities.Contains("UNRESOLVED_17806") Then
                                            csTypeValue = "UNRESOLVED_17882"
                                        Else
                                            csTypeValue = "UNRESOLVED_17940"
                                        End If
                                    End If
                                ElseIf .Contains("{other_geometry_informations}") Then
                                    csTypeValue = "UNRESOLVED_18008"
                                End If
                            End With
                        Else
                            csTypeValue = "UNRESOLVED_18028"
                        End If
                    End If
                Next
            End If
        End If
        ' An empty string means no path produced a type, so neither table is changed for this row.
        If Not String.IsNullOrEmpty(csTypeValue) Then
            ' Depends on the column added in CreateGeometrySerialsTypeTable being reachable under
            ' this key.
            typeColumn = targetGeometryTypeTable.Columns("common_type")
            ' One lookup row is added for each source row that resolves a value. The lookup row
            ' and the source row's added column receive the same text.
            targetGeometryTypeTable.Rows.Add(GeometryModelTypeRow).Cells.Add(typeColumn.Key, New StringValue(csTypeValue))
            GeometryModelTypeRow.Cells.Add(GeometryTypeSerialCsColumn.Key, New StringValue(csTypeValue))
        End If
    End Sub
    ''' <summary>
    ''' Tags a column with the template classification; a Nothing column is ignored.
    ''' </summary>
    Private Sub AddSerialsColumnClassification(column As ColumnBase)
        If column IsNot Nothing Then
            column.Classifications.Add(GeometryTypeClassification)
        End If
    End Sub

#End Region
End Class
End Namespace
