' Adds derived columns to a DataCube model as a layer module. Process resolves one classification
' identity into the shared ClassificationType field, raises a single progress message, then runs
' two passes in a fixed order. ClassificationType has to be set first, because ApplyClassification
' in the first pass reads it. The first pass works on the table keyed by
' CONST_ANNOTATIONOCCURRENCE and gives each row a reference list, gathered by following its
' CONST_SPACEREFERENCES references one hop further. The second pass works on the table keyed by
' CONST_POSSESSEDT and writes four text cells per row, taken from rows it references, with
' bracketed cell-status text when a name is absent.
Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports MODULE_CLASSIFICATIONS = Belritro.simplebim.Developer.Core.Libraries.DC.Classifications
Imports MODULE_GENERIC = Belritro.simplebim.Developer.Core.Libraries.DC.Identities
Imports MODULE_ENTITIES = Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Identities
Imports MODULE_MVD = Belritro.simplebim.Developer.Core.Libraries.MVD.Identities

'-------------------------------------------------
' experimental layer to add special references that
' end in a flat list
'-------------------------------------------------

''' <summary>
''' Flat layer code framework
''' </summary>
Public Class FlatSpecialLayer : Implements ILayerModule : Implements IWithProgressReporting

    ''' <summary>
    ''' DataCube layer definition
    ''' </summary>
    Private ClassificationType As SemanticClassification

    ''' <summary>
    ''' DataCube layer definition
    ''' </summary>
    ''' <remarks>
    ''' The GUID identifies the type of layer.
    ''' </remarks>
    Public ReadOnly Property Guid As Guid Implements ILayerModule.Guid
        Get
            ' A new Guid is built from the same literal on every call, so each read returns an
            ' equal value.
            Return New System.Guid("A9E363CA-B1EC-4491-8E44-1E32DC4DC1E0")
        End Get
    End Property

    ''' <summary>
    ''' DataCube layer definition
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
        Get
            ' The layer reports itself enabled unconditionally; nothing in this class switches it
            ' off.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' DataCube layer definition
    ''' </summary>
    ''' <remarks>
    ''' Name of layer
    ''' </remarks>
    Public ReadOnly Property Name As String Implements ILayerModule.Name
        Get
            Return "Flat special references"
        End Get
    End Property

    ''' <summary>
    ''' DataCube layer definition
    ''' </summary>
    ''' <remarks>
    ''' Description of layer
    ''' </remarks>
    Public ReadOnly Property Description As String Implements ILayerModule.Description
        Get
            Return "Adding special references"
        End Get
    End Property

    ''' <summary>
    ''' DataCube layer definition
    ''' </summary>
    Public ReadOnly Property Image As Bitmap Implements ILayerModule.Image
        Get
            ' No image is supplied, so callers of Image receive Nothing.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' DataCube layer definition
    ''' </summary>
    Public Sub Process(model As Model) Implements ILayerModule.Process

        'init type
        ClassificationType = MODULE_CLASSIFICATIONS.GetClassificationIdentity(CONST_CLASS_SPACES, model)

        'progress
        RaiseEvent ProgressInfoChanged("Adding special references...")

        'special references
        ChangeReferencesToClassificationsOnDeepLayers(model)

        'flat property hierarchy
        ReversePropertiesOnDeepLayers(model)

    End Sub

    ''' <summary>
    ''' Process raises this event once, with a fixed message, before either pass runs.
    ''' </summary>
    Public Event ProgressInfoChanged As IWithProgressReporting.ProgressInfoChangedEventHandler Implements IWithProgressReporting.ProgressInfoChanged

    Public Event ProgressSectionCompleted As IWithProgressReporting.ProgressSectionCompletedEventHandler Implements IWithProgressReporting.ProgressSectionCompleted

    Public ReadOnly Property ProgressSections As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
        Get
            ' ProgressSections returns Nothing rather than a collection, so consumers get no
            ' section breakdown from this layer.
            Return Nothing
        End Get
    End Property

    Public Event ProgressSectionStarted As IWithProgressReporting.ProgressSectionStartedEventHandler Implements IWithProgressReporting.ProgressSectionStarted

    Public Event TaskStepsCompleted As IWithProgressReporting.TaskStepsCompletedEventHandler Implements IWithProgressReporting.TaskStepsCompleted

    ''' <summary>
    ''' Special flat hierarchy
    ''' </summary>
    ''' <remarks>
    ''' - Reference list as column on the element table
    ''' </remarks>
    Private Sub ChangeReferencesToClassificationsOnDeepLayers(ByRef o As Belritro.simplebim.Developer.Core.DataCube.DataModel.Model)

        'init
        Dim ShoeCell As ReferenceValueList
        ' ShoeClassification is the newly added list column that receives each row's result;
        ' heelColumn is an existing column that only gets the classification.
        Dim ShoeClassification As ColumnBase
        Dim ShoeRef As ReferenceValue
        Dim heelColumn As ColumnBase
        Dim ShoeTable As Table

        ShoeTable = Nothing
        ShoeRef = Nothing

        'get table for elements
        If o.Tables.Contains(MODULE_ENTITIES.GetEntityIdentityKey(CONST_ANNOTATIONOCCURRENCE)) = False Then
            ' Without the CONST_ANNOTATIONOCCURRENCE table the pass stops here, so no column is
            ' created and no classification is applied.
            Return
        End If

        ShoeTable = o.Tables(MODULE_ENTITIES.GetEntityIdentityKey(CONST_ANNOTATIONOCCURRENCE))
        ' The new column is a Reference column with List aggregation, so each of its cells holds a
        ' ReferenceValueList; it is added once per run, before any row is filled.
        ShoeClassification = ShoeTable.Columns.Add(MODULE_GENERIC.GetIdentity(CONST_SPACEHEELTYPE, o), ColumnType.Reference, AggregationType.List)
        heelColumn = ShoeTable.Columns(CONST_INSTANCEATTRIBUTES)

        'apply classification
        ApplyClassification(ShoeClassification)
        ' Both columns get the same ClassificationType; ApplyClassification skips a Nothing
        ' column, so this step adds nothing if the lookup yields no column.
        ApplyClassification(heelColumn)

        'build reference list and add
        ShoeCell = Nothing

        ' A fresh list is created for each row, so rows never share list instances, and every row
        ' receives a cell even when it has no CONST_SPACEREFERENCES value.
        For Each ShoeRow As Row In ShoeTable.Rows

            'build reference list and add
            Dim shoeReflist As New ReferenceValueList()

            ' ShoeCell is reused as the output of TryGetReferenceValueList and is read only after
            ' a successful call, so a previous row's list is never iterated for a row that lacks
            ' the value.
            If ShoeRow.Helper.TryGetReferenceValueList(CONST_SPACEREFERENCES, ShoeCell) Then

                'find elem
                For Each heelrbetween As ReferenceValue In ShoeCell
                    ' Each reference is resolved through the model helper to its target row, which
                    ' can sit in any table of the model.
                    Dim shoeheelrow As Row = o.Helper.GetTableRow(heelrbetween)

                    'find reference value in shoe
                    If shoeheelrow.Helper.TryGetReferenceValue(CONST_INSTANCEATTRIBUTES, ShoeRef) Then
                        ' Targets without a CONST_INSTANCEATTRIBUTES reference are skipped, so the
                        ' list can be shorter than the source: three space references where two
                        ' targets carry the attribute give a two-item list, in source order.
                        shoeReflist.Add(ShoeRef)
                    End If
                Next

            End If

            ' The cell is keyed by the new column's key; a row with no references gets an empty
            ' list rather than no cell.
            ShoeRow.Cells.Add(ShoeClassification.Key, shoeReflist)

        Next

    End Sub


    '----------------------------------------------------------------
    ' Supporting Function ReversePropertiesOnDeepLayers (1 function)
    '----------------------------------------------------------------
    Private Sub ReversePropertiesOnDeepLayers(o As Belritro.simplebim.Developer.Core.DataCube.DataModel.Model)

        Dim possessor As Table

        'determine possessors
        possessor = o.Tables(MODULE_ENTITIES.GetEntityIdentityKey(CONST_POSSESSEDT))

        'bind hierarchy
        If possessor IsNot Nothing Then
            ' The property pass runs only when the CONST_POSSESSEDT lookup yields a table;
            ' otherwise this pass leaves the model unchanged.
            BindCustomHierarchyOnDeepLayers(possessor, o)
        End If

    End Sub


    '-----------------------------------------------------------------------------------------------------------
    ' Supporting Function BindCustomHierarchyOnDeepLayers (1 function, 1 sub)
    ' the main possessor must be the lowest entities on which is placed the custom properties level
    '-----------------------------------------------------------------------------------------------------------
    Private Sub BindCustomHierarchyOnDeepLayers(ByVal possessed As Table, ByVal hostModel As Belritro.simplebim.Developer.Core.DataCube.DataModel.Model)

        'init
        Dim tx_propertyval, possessionPlaceHierEntityName As String
        ' Four Mixed columns are added to the possessed table, each filled with a string for every
        ' row: the referenced definition's name, its attribute name, the possession place name and
        ' that place's entity name.
        Dim colAttVal, colPropNam, colOwnHier, colOwnHierName As ColumnBase
        ' These identities are used only in the fallback branches, to pick the cell whose status
        ' is printed when a name is missing.
        Dim relPropDef, relPosses, relVaries As SemanticIdentity
        Dim possessionPlaceRow, hierRow As Row
        Dim propcell As Cell
        ' These ByRef outputs are shared across rows and are read only after the TryGet call that
        ' fills them succeeds.
        Dim relAttDef As ReferenceValue = Nothing
        Dim unitName As StringValue = Nothing
        Dim propdefname As StringValue = Nothing
        Dim relPossessionPlace As ReferenceValue = Nothing
        Dim possessionPlaceName As StringValue = Nothing

        '--------------------------
        '1. create on possessor target table name and value columns
        colAttVal = possessed.Columns.Add(MODULE_GENERIC.GetIdentity(CONST_PROPERTYVALUE, hostModel), ColumnType.Mixed)
        colPropNam = possessed.Columns.Add(MODULE_GENERIC.GetIdentity(CONST_PROPERTYNAME, hostModel), ColumnType.Mixed)
        colOwnHier = possessed.Columns.Add(MODULE_GENERIC.GetIdentity(CONST_POSSESSIONPLACEHIERENTITY, hostModel), ColumnType.Mixed)
        colOwnHierName = possessed.Columns.Add(MODULE_GENERIC.GetIdentity(CONST_POSSESSIONPLACEHIERNAME, hostModel), ColumnType.Mixed)
        relPropDef = MODULE_MVD.GetIdentity(CONST_PROPDEF, hostModel)
        relPosses = MODULE_MVD.GetIdentity(CONST_PROCAPPCAT, hostModel)
        relVaries = MODULE_GENERIC.GetIdentity(CONST_VARIESOVERT, hostModel)

        '2. grab the attributes
        For Each possessionPlaceRow In possessed.Rows

            ' These defaults apply when the row has no CONST_PROPDEF reference: the value column
            ' gets CONST_LONELY_NOPROPNAME and the name column gets "-".
            Dim attributeValue As String = CONST_LONELY_NOPROPNAME
            Dim proptypename As String = "-"

            '{rel}
            If possessionPlaceRow.Helper.TryGetReferenceValue(CONST_PROPDEF, relAttDef) Then

                '{aea}
                Dim aeaRow As Row = hostModel.Helper.GetTableRow(relAttDef)

                '3. get attribute data
                If aeaRow.Helper.TryGetStringValue(CONST_NAME, unitName) Then
                    ' The value column receives the CONST_NAME string of the referenced definition
                    ' row, not a value read from the possessed row itself.
                    attributeValue = unitName.Value
                Else
                    propcell = aeaRow.Cells(relPropDef.Key)
                    ' When CONST_NAME is absent, the status of the relPropDef cell is lower-cased
                    ' and bracketed, so a status whose text is Abc yields "[abc]".
                    attributeValue = String.Format("[{0}]", propcell.Status.ToString.ToLower)
                End If

                '{verify propdef}
                If aeaRow.Helper.TryGetStringValue(CONST_ATTRIBUTENAME, propdefname) Then
                    ' The name column takes the CONST_ATTRIBUTENAME string of the same referenced
                    ' row.
                    proptypename = propdefname.Value
                Else
                    propcell = aeaRow.Cells(relPosses.Key)
                    ' This is the same bracketed lower-case fallback, using the status of the
                    ' relPosses cell instead.
                    proptypename = String.Format("[{0}]", propcell.Status.ToString.ToLower)
                End If

            End If

            '{cat}
            possessionPlaceRow.Cells.Add(colAttVal.Key, attributeValue)

            'adding proptype value
            possessionPlaceRow.Cells.Add(colPropNam.Key, proptypename)

            'possession place
            tx_propertyval = CONST_TYPINGERR
            ' These defaults apply to rows without a CONST_POSSESSIONPLACE reference:
            ' CONST_TYPINGERR for the place name and "-" for its entity name.
            possessionPlaceHierEntityName = "-"

            If possessionPlaceRow.Helper.TryGetReferenceValue(CONST_POSSESSIONPLACE, relPossessionPlace) Then

                ' The possession place reference is resolved to its row, whose table also supplies
                ' the entity name below.
                hierRow = hostModel.Helper.GetTableRow(relPossessionPlace)

                If hierRow.Helper.TryGetStringValue(CONST_NAME, possessionPlaceName) Then
                    tx_propertyval = possessionPlaceName.Value
                Else
                    ' The fallback uses the relVaries cell's status, in the same bracketed
                    ' lower-case form.
                    propcell = hierRow.Cells(relVaries.Key)
                    tx_propertyval = String.Format("[{0}]", propcell.Status.ToString.ToLower)
                End If

                Dim hierIdentity As SemanticIdentity = MODULE_MVD.GetMvdIdentity(hierRow.Table)
                ' The MVD identity of the place's table supplies the entity name; when none is
                ' found, the table's own name is used instead.
                If hierIdentity Is Nothing Then
                    possessionPlaceHierEntityName = hierRow.Table.Name
                Else
                    possessionPlaceHierEntityName = hierIdentity.Name
                End If

            End If

            ' Both cells are added on every iteration, so all four new columns are filled on every
            ' row of the possessed table.
            possessionPlaceRow.Cells.Add(colOwnHier.Key, tx_propertyval)
            possessionPlaceRow.Cells.Add(colOwnHierName.Key, possessionPlaceHierEntityName)

        Next

    End Sub


    '----------------------------------------------------------------
    ' Supporting Function ApplyClassification (1 sub)
    '----------------------------------------------------------------
    Private Sub ApplyClassification(column As ColumnBase)

        If column IsNot Nothing AndAlso ClassificationType IsNot Nothing Then
            ' ClassificationType is set at the start of Process, before either pass runs, so
            ' every column gets the same classification; a key the cube cannot resolve gives none.
            column.Classifications.Add(ClassificationType)
        End If

    End Sub


End Class
