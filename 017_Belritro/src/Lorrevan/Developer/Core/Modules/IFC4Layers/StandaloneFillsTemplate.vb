Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC
Imports IFC4 = Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Lorrevan.Developer.Core.Modules.IFC4Layers

    Public Class StandaloneFillsTemplate
        Implements DataCube.Layers.ITemplateModule2

        ''' <summary>
        ''' Proporciona el identificador de la plantilla
        ''' </summary>
        Public ReadOnly Property Guid As Guid Implements DataCube.Layers.ITemplateModule2.Guid
            Get
                Return New Guid("8933DCB2-DE17-4BA0-8FC3-C1419C07CD5E")
            End Get
        End Property
        ''' <summary>
        ''' Proporciona el nombre de la plantilla
        ''' </summary>
        Public ReadOnly Property Name As String Implements DataCube.Layers.ITemplateModule2.Name
            Get
                Return "Show standalone fills"
            End Get
        End Property
        ''' <summary>
        ''' Proporciona la descripción de la plantilla
        ''' </summary>
        Public ReadOnly Property Description As String Implements DataCube.Layers.ITemplateModule2.Description
            Get
                Return "Show standalone IfcDoor/IfcWindows being fills with no voids"
            End Get
        End Property
        ''' <summary>
        ''' Proporciona el estado aplicable de la plantilla
        ''' </summary>
        Public ReadOnly Property Enabled As Boolean Implements DataCube.Layers.ITemplateModule2.Enabled
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Aplica la plantilla sobre un modelView
        ''' </summary>
        Public Sub Apply(ByVal modelView As DataCube.DataModelView.ModelView) Implements DataCube.Layers.ITemplateModule2.Apply
            Call Me.ApplyTemplate(modelView.Model)
        End Sub
        ''' <summary>
        ''' Aplica la plantilla sobre un modelo completo
        ''' </summary>
        Friend Sub Apply(ByVal Model As DataCube.DataModel.Model)
            Call Me.ApplyTemplate(Model)
        End Sub
        ''' <summary>
        ''' Aplica la plantilla sobre un modelo completo
        ''' </summary>
        Private Sub ApplyTemplate(ByVal Model As DataCube.DataModel.Model)
            Dim TQ As DataModel.Table, TV As DataModel.Table
            Dim KV As DataCube.Identification.SemanticIdentity, KP As DataCube.Identification.SemanticIdentity
            Dim i As Integer
            Dim SuspendEvents As Boolean

            ' Both tables are checked before any identity is created or events are suspended, so
            ' the model is left untouched when either is missing.
            If Not Model.Tables.Contains("UnreadableTable1") Then Exit Sub
            TV = Model.Tables("UnreadableTable1")
            If Not Model.Tables.Contains("UnreadableTable2") Then Exit Sub

            TQ = Model.Tables("UnreadableTable2")
            KV = DC.Identities.GetIdentity("UnreadableIdentity1", Model)
            ' Both identities are tagged with the "Hidden" metadata item before any column is
            ' built from them.
            KV.Metadata.SetItem("Hidden")
            KP = DC.Identities.GetIdentity("UnreadableIdentity2", Model)
            KP.Metadata.SetItem("Hidden")

            ' Events are suspended only if the caller had not already done so, and SuspendEvents
            ' records which case applies.
            If Model.IsSuspendedEvents Then
                SuspendEvents = True
            Else
                SuspendEvents = False
                ' This suspension covers all the cell writes made for doors and windows below.
                Model.SuspendEvents(True)
            End If

            If Model.Tables.Contains("IfcDoor") Then
                Dim TD As DataModel.Table = Model.Tables("IfcDoor")
                If TD.Rows.Count > 0 Then
                    ' The counter i is passed by reference, so it accumulates across the door and
                    ' window tables. Its value is the total of rows from both tables left marked
                    ' as filled.
                    Call Me.AssignHasFills(TD, TV, TQ, KP, KV, i)
                End If
            End If

            If Model.Tables.Contains("IfcWindow") Then
                Dim TW As DataModel.Table = Model.Tables("IfcWindow")
                If TW.Rows.Count > 0 Then
                    Call Me.AssignHasFills(TW, TV, TQ, KP, KV, i)
                End If
            End If

            ' Events are resumed only when this method suspended them, so a caller's own
            ' suspension stays in place.
            If SuspendEvents = False Then Model.ResumeEvents()

            ' With no matching rows in either table, i keeps its default of zero.
            If i = 0 Then
                Application.ReportInformation("No encontradas relaciones en el modelo.")
            Else
                Application.ReportInformation(String.Format("Relaciones actualizadas: {0}", i))
            End If

            Application.ReportInformation("La plantilla de Podium ha terminado de ejecutarse.")
        End Sub
        ''' <summary>
        ''' Marca en cada fila de la tabla si el elemento es un relleno independiente
        ''' </summary>
        Private Sub AssignHasFills(ByVal TV As DataModel.Table, ByVal TVH As DataModel.Table, ByVal TQ As DataModel.Table, ByVal KV As DataCube.Identification.SemanticIdentity, ByVal KP As DataCube.Identification.SemanticIdentity, ByRef Count As Integer)
            Dim Filled As Boolean
            Dim Hosted As Boolean
            Dim VoidedRows As DataCube.Query.RowCollection
            Dim FilledRows As DataCube.Query.RowCollection

            Dim HasFillsWallsColumn As DataModel.ColumnBase
            Dim HasFillsColumn As DataModel.ColumnBase
            Dim KeyQ As String
            Dim HasVoidsColumn As DataModel.ColumnBase
            Dim IsFilledColumn As DataModel.ColumnBase
            Dim HostsColumn As DataModel.ColumnBase
            Dim HostElementColumn As DataModel.ColumnBase
            Dim HostVoidsColumn As DataModel.ColumnBase

            VoidedRows = Nothing
            FilledRows = Nothing
            HasVoidsColumn = Nothing
            IsFilledColumn = Nothing

            ' An existing column is reused, so running the template again adds no second column
            ' for the same identity.
            If Not TV.TryGetColumn(KP, HasVoidsColumn) Then
                HasVoidsColumn = TV.Columns.Add(KP, DataCube.DataModel.Columns.ColumnType.Boolean)
            End If
            If Not TV.TryGetColumn(KV, IsFilledColumn) Then
                IsFilledColumn = TV.Columns.Add(KV, DataCube.DataModel.Columns.ColumnType.Boolean)
            End If

            KeyQ = IFC4.Identities.GetJumpAttributeIdentityKey("UnreadableEntity1", "UnreadableAttribute1")
            HasFillsWallsColumn = TV.Columns(KeyQ)
            KeyQ = IFC4.Identities.GetJumpAttributeIdentityKey("UnreadableEntity2", "UnreadableAttribute2")
            HasFillsColumn = TVH.Columns(KeyQ)
            HostsColumn = TVH.Columns("UnreadableColumn1")
            HostElementColumn = TQ.Columns("UnreadableColumn2")
            HostVoidsColumn = TQ.Columns("UnreadableColumn3")

            ' Only these two columns are checked. The columns added above stay in the table even
            ' when this exits.
            If HasFillsWallsColumn Is Nothing OrElse HasFillsColumn Is Nothing Then
                Application.ReportWarning("UnreadableWarning")
                Exit Sub
            End If

            For Each R As DataModel.Row In TV.Rows
                ' A row counts as filled unless at least one row is reached through both reference
                ' columns. A row with no references at all is therefore counted.
                Filled = True
                Hosted = False

                If R.Helper.TryGetReferencedRows(HasFillsWallsColumn, VoidedRows) Then
                    For Each RX As DataModel.Row In VoidedRows

                        If RX.Helper.TryGetReferencedRows(HasFillsColumn, FilledRows) Then
                            For Each RY As DataModel.Row In FilledRows
                                ' Once any row reached here is matched, Hosted stays True and the
                                ' remaining rows are not examined.
                                Filled = False
                                If Hosted Then Exit For
                                Dim HostRow As DataModel.Row = Nothing
                                Dim HostElementRow As DataModel.Row = Nothing
                                Dim HostVoidRows As DataCube.Query.RowCollection = Nothing

                                ' AndAlso stops at the first missing link, which leaves Hosted
                                ' False. The chain runs from RX to its host row, then to the host
                                ' element, then to that element's rows.
                                If RX.Helper.TryGetReferencedRow(HostsColumn, HostRow) AndAlso HostRow.Helper.TryGetReferencedRow(HostElementColumn, HostElementRow) AndAlso HostElementRow.Helper.TryGetReferencedRows(HostVoidsColumn, HostVoidRows) Then
                                    For Each RZ As DataModel.Row In HostVoidRows
                                        ' Rows are matched by Reference, and the loop stops at the
                                        ' first match.
                                        If RZ.Reference = RY.Reference Then
                                            Hosted = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next

                        End If
                    Next

                End If

                If Filled Then
                    Call R.Cells.Add(HasVoidsColumn.Key, True)
                    ' Only rows marked True here add to the count that is reported.
                    Count += 1
                Else
                    ' A cell is written for every row, either True or False, so no row is left
                    ' without a value in either column.
                    Call R.Cells.Add(HasVoidsColumn.Key, False)
                End If

                If Hosted Then
                    Call R.Cells.Add(IsFilledColumn.Key, True)
                Else
                    Call R.Cells.Add(IsFilledColumn.Key, False)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Proporciona un flag que indica si la plantilla modifica el modelo
        ''' </summary>
        Public ReadOnly Property ModelChanged As Boolean Implements DataCube.Layers.ITemplateModule2.ModelChanged
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Proporciona un flag que indica si la plantilla modifica el modelView
        ''' </summary>
        Public ReadOnly Property ModelViewChanged As Boolean Implements DataCube.Layers.ITemplateModule2.ModelViewChanged
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Proporciona un flag que indica si la plantilla modifica la referencia para locaciones globales
        ''' </summary>
        Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements DataCube.Layers.ITemplateModule2.ReferenceGeometryChanged
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Flag que indica si la acciones que realiza el módulo son deshacibles. 
        ''' </summary>
        ''' <returns>Flag</returns>
        ''' <remarks>Flag</remarks>
        Public ReadOnly Property IsUndoable As Boolean Implements DataCube.Layers.ITemplateModule2.IsUndoable
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Gets the image that represent the rule.
        ''' </summary>
        ''' <remarks>
        ''' <example>
        ''' The following code sample shows how to use the <b>Image</b> property.
        ''' <code language="VBNET">
        ''' <span style="color:blue">Dim</span> _rule <span style="color:blue">As</span> IRuleExtensibility = Nothing
        ''' <span style="color:blue">Dim</span> _Image <span style="color:blue">As</span> Bitmap = _rule.Image
        ''' </code>
        ''' </example>
        ''' </remarks>
        Public ReadOnly Property Image As System.Drawing.Bitmap Implements DataCube.Layers.ITemplateModule2.Image
            Get
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Gets or sets the list of old names for a module.
        ''' </summary>
        ''' <returns>List of OldNames</returns>
        Public ReadOnly Property OldNames As System.Collections.ObjectModel.ReadOnlyCollection(Of String) Implements DataCube.Layers.ITemplateModule2.OldNames
            Get
                Dim result As New List(Of String)
                result.Add("IfcWindow/IfcDoor Illustrator")
                Return result.AsReadOnly
            End Get
        End Property

    End Class

End Namespace
