' Flags, in a new Boolean column, each row that references a row of the "ToPart" table, for every
' other non-empty table holding a "DCTable138" column. Apply or the Friend entry point passes the
' model to ElementsWithParts. That routine reads Configuration to choose between a "HasParts"
' column and an "IsPartOf" column, counts the flagged rows and reports the count after model
' events resume. Configuration is created lazily on first read and kept for the instance's
' lifetime.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
Public Class ElementsWithPartsTemplate
	Implements DataCube.Layers.ITemplateModule2, IWithModuleConfiguration

	Public ReadOnly Property Guid As Guid Implements DataCube.Layers.ITemplateModule2.Guid
		Get
			Return New Guid("CB66C65E-0C4D-4A18-8CD7-F12A96E5AB91")
		End Get
	End Property

	Public ReadOnly Property Name As String Implements DataCube.Layers.ITemplateModule2.Name
		Get
			Return "Categorize elements with parts"
		End Get
	End Property

	Public ReadOnly Property Description As String Implements DataCube.Layers.ITemplateModule2.Description
		Get
			Return "Working with elements that have parts."
		End Get
	End Property

	Public ReadOnly Property Enabled As Boolean Implements DataCube.Layers.ITemplateModule2.Enabled
		Get
			Return True
		End Get
	End Property

	Public ReadOnly Property Image As Bitmap Implements DataCube.Layers.ITemplateModule2.Image
		Get
			Return Nothing
		End Get
	End Property

	''' <summary>
	''' Works on the view's underlying model, so the whole model is scanned, not only what the view
	''' shows.
	''' </summary>
	Public Sub Apply(modelView As DataCube.DataModelView.ModelView) Implements DataCube.Layers.ITemplateModule2.Apply
		ElementsWithParts(modelView.Model)
	End Sub

	''' <summary>
	''' Lets callers holding a Model run the same scan without a ModelView.
	''' </summary>
	Friend Sub ElementsWithPartsTemplate_Apply(o As Model)
		ElementsWithParts(o)
	End Sub

	Public ReadOnly Property ModelChanged As Boolean Implements DataCube.Layers.ITemplateModule2.ModelChanged
		Get
			Return True
		End Get
	End Property

	Public ReadOnly Property ModelViewChanged As Boolean Implements DataCube.Layers.ITemplateModule2.ModelViewChanged
		Get
			Return True
		End Get
	End Property

	Public ReadOnly Property ReferenceGeometryChanged() As Boolean Implements DataCube.Layers.ITemplateModule2.ReferenceGeometryChanged
		Get
			Return False
		End Get
	End Property

	Public ReadOnly Property IsUndoable() As Boolean Implements DataCube.Layers.ITemplateModule2.IsUndoable
		Get
			Return False
		End Get
	End Property

	''' <summary>
	''' Holds the same two strings that ElementsWithParts looks for under "ConfigurationKey".
	''' </summary>
	Public ReadOnly Property OldNames As ObjectModel.ReadOnlyCollection(Of String) Implements DataCube.Layers.ITemplateModule2.OldNames
		Get
			Return (New List(Of String) From {"TwoParts", "ElementsWithParts"}).AsReadOnly()
		End Get
	End Property

	Private _configuration As ModuleConfiguration

	Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
		Get
			If _configuration Is Nothing Then _configuration = New ModuleConfiguration
			Return _configuration
		End Get
	End Property

	Private Sub ElementsWithParts(o As DataModel.Model)

		Dim kv As DataModel.Table = Nothing
		Dim pocetPrvko As Integer
		Dim col098 As Query.RowCollection = Nothing
		Dim reportModifications As Boolean
		Dim partExists As Boolean
		Dim DobaZaktualizovania As Boolean

		' Remembers whether a caller had already suspended events, so that only a suspension
		' started here is resumed at the end.
		If o.IsSuspendedEvents Then
			DobaZaktualizovania = True
		Else
			DobaZaktualizovania = False
			o.SuspendEvents(True)
		End If

		' Either configuration value switches the routine from writing "HasParts" columns to
		' writing "IsPartOf" columns; with neither value it writes "HasParts" columns.
		If Configuration.Contains("ConfigurationKey", "TwoParts", False) OrElse Configuration.Contains("ConfigurationKey", "ElementsWithParts", False) Then
			partExists = True
		End If

		Dim hostSI = Libraries.DC.Identities.GetIdentity("HasParts", o)
		hostSI.Metadata.SetItem("HostMetadata")
		Dim partSI = Libraries.DC.Identities.GetIdentity("IsPartOf", o)
		partSI.Metadata.SetItem("PartMetadata")

		' Without a "ToPart" table nothing is scanned, so the count stays 0 and the "none found"
		' message is reported.
		If o.Tables.TryGetTable("ToPart", kv)

			For Each t In o.Tables
				If t.Rows.Count > 0 AndAlso t IsNot kv Then
					Dim colv01 As ColumnBase = Nothing
					If t.TryGetColumn("DCTable138", colv01) 

						Dim hostCol As ColumnBase
						' When the column already exists, TryGetColumn fills hostCol, but the Else
						' branch then clears it, so cells are written only into a column added on
						' this run.
						If Not partExists AndAlso Not t.TryGetColumn(hostSI, hostCol) Then
							hostCol = t.Columns.Add(hostSI, Columns.ColumnType.Boolean)
							reportModifications = True
						Else
							hostCol = Nothing
						End If

						Dim partCol As ColumnBase
						' The "IsPartOf" column is added only to tables whose identities already
						' include "IsPartOf".
						If partExists AndAlso t.Identities.Contains("IsPartOf") AndAlso Not t.TryGetColumn(partSI, partCol) Then
							partCol = t.Columns.Add(partSI, Columns.ColumnType.Boolean)
							reportModifications = True
						Else
							partCol = Nothing
						End If

						For Each r In t.Rows
							Dim val As Boolean = False

							' A row is flagged when at least one row it references lies in the
							' "ToPart" table. For example, references to rows in two other tables
							' and one "ToPart" row give True.
							If r.Helper.TryGetReferencedRows(colv01, col098) Then
								For Each n In col098
									If n.Table Is kv Then
										val = True
										Exit For
									End If
								Next
							End If

							If Not partExists AndAlso hostCol IsNot Nothing Then
								r.Cells.Add(hostCol.Key, val)
							End If

							If partExists AndAlso partCol IsNot Nothing Then
								r.Cells.Add(partCol.Key, val)
							End If

							' The count includes flagged rows even when no column was written. For
							' example, a table with 3 rows, 2 of them referencing "ToPart", adds
							' 2.
							If val Then pocetPrvko += 1
						Next
					End If
				End If
			Next
		End If
		' Events resume before the messages are reported, so listeners see the new columns first.
		If DobaZaktualizovania = False Then o.ResumeEvents()
		If partExists Then
			If pocetPrvko = 0 Then
				Application.ReportInformation("No elements with parts were found.")
			Else
				Application.ReportInformation(String.Format("{0} elements with parts were found.", pocetPrvko))
			End If
			If reportModifications Then Application.ReportInformation("The Layer was modified with new Columns.")
		Else
			If pocetPrvko = 0 Then
				Application.ReportInformation("No elements that are parts of other elements were found.")
			Else
				Application.ReportInformation(String.Format("{0} elements that are parts of other elements were found.", pocetPrvko))
			End If
			If reportModifications Then Application.ReportInformation("The Layer was modified with new Columns.")
		End If
	End Sub
End Class
End Namespace
