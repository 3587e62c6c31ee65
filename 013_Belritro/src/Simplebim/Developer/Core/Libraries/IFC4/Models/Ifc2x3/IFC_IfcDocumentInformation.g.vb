Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	' <IfcDocumentInformation> IfcDocumentInformation EXPRESS ENTITY
	Public Class IfcDocumentInformation
		Inherits Ifc2x3Base
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New()
			Dim tbl As Table = model.Tables(EXPRESSID_IfcDocumentInformation)
			SetTable(tbl, False)
		End Sub

		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property DocumentId() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDocumentInformation_DocumentId)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDocumentInformation_DocumentId, value)
			End Set
		End Property

		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property Name() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDocumentInformation_Name)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDocumentInformation_Name, value)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property Description() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDocumentInformation_Description)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDocumentInformation_Description, value)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property DocumentReferences() As List(Of IfcDocumentReference)
			Get
				Dim v As New List(Of IfcDocumentReference)()
				Dim l As List(Of Row) = GetReferencedRowList(EXPRESSID_IfcDocumentInformation_DocumentReferences)
				Dim t As Ifc2x3Base
				If l IsNot Nothing AndAlso l.Count > 0 Then
					For Each dr As Row In l
						t = Factory.GetWrapper(dr)
						If t IsNot Nothing AndAlso TypeOf t Is IfcDocumentReference Then v.Add(DirectCast(t, IfcDocumentReference))
					Next
				End If
				Return v
			End Get
			Set(value As List(Of IfcDocumentReference))
				Dim l As New List(Of Row)()
				For Each t As IfcDocumentReference In value
					l.Add(t.Row)
				Next
				SetReferencedRowList(EXPRESSID_IfcDocumentInformation_DocumentReferences, l)
			End Set
		End Property

		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property Purpose() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDocumentInformation_Purpose)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDocumentInformation_Purpose, value)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property IntendedUse() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDocumentInformation_IntendedUse)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDocumentInformation_IntendedUse, value)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property Scope() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDocumentInformation_Scope)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDocumentInformation_Scope, value)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property Revision() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDocumentInformation_Revision)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDocumentInformation_Revision, value)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property DocumentOwner() As Ifc2x3Base
			Get
				Return Factory.GetWrapper(GetReferencedRow(EXPRESSID_IfcDocumentInformation_DocumentOwner))
			End Get
			Set(value As Ifc2x3Base)
				SetReferencedRow(EXPRESSID_IfcDocumentInformation_DocumentOwner, value.Row)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property Editors() As List(Of Ifc2x3Base)
			Get
				Dim v As New List(Of Ifc2x3Base)()
				Dim l As List(Of Row) = GetReferencedRowList(EXPRESSID_IfcDocumentInformation_Editors)
				Dim t As Ifc2x3Base
				If l IsNot Nothing AndAlso l.Count > 0 Then
					For Each dr As Row In l
						t = Factory.GetWrapper(dr)
						If t IsNot Nothing AndAlso TypeOf t Is Ifc2x3Base Then v.Add(t)
					Next
				End If
				Return v
			End Get
			Set(value As List(Of Ifc2x3Base))
				Dim l As New List(Of Row)()
				For Each t As Ifc2x3Base In value
					l.Add(t.Row)
				Next
				SetReferencedRowList(EXPRESSID_IfcDocumentInformation_Editors, l)
			End Set
		End Property

		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property CreationTime() As IfcDateAndTime
			Get
				Dim t As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(EXPRESSID_IfcDocumentInformation_CreationTime))
				If t IsNot Nothing AndAlso TypeOf t Is IfcDateAndTime Then Return DirectCast(t, IfcDateAndTime) Else Return Nothing
			End Get
			Set(value As IfcDateAndTime)
				SetReferencedRow(EXPRESSID_IfcDocumentInformation_CreationTime, value.Row)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property LastRevisionTime() As IfcDateAndTime
			Get
				Dim t As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(EXPRESSID_IfcDocumentInformation_LastRevisionTime))
				If t IsNot Nothing AndAlso TypeOf t Is IfcDateAndTime Then Return DirectCast(t, IfcDateAndTime) Else Return Nothing
			End Get
			Set(value As IfcDateAndTime)
				SetReferencedRow(EXPRESSID_IfcDocumentInformation_LastRevisionTime, value.Row)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property ElectronicFormat() As IfcDocumentElectronicFormat
			Get
				Dim t As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(EXPRESSID_IfcDocumentInformation_ElectronicFormat))
				If t IsNot Nothing AndAlso TypeOf t Is IfcDocumentElectronicFormat Then Return DirectCast(t, IfcDocumentElectronicFormat) Else Return Nothing
			End Get
			Set(value As IfcDocumentElectronicFormat)
				SetReferencedRow(EXPRESSID_IfcDocumentInformation_ElectronicFormat, value.Row)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property ValidFrom() As IfcCalendarDate
			Get
				Dim t As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(EXPRESSID_IfcDocumentInformation_ValidFrom))
				If t IsNot Nothing AndAlso TypeOf t Is IfcCalendarDate Then Return DirectCast(t, IfcCalendarDate) Else Return Nothing
			End Get
			Set(value As IfcCalendarDate)
				SetReferencedRow(EXPRESSID_IfcDocumentInformation_ValidFrom, value.Row)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property ValidUntil() As IfcCalendarDate
			Get
				Dim t As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(EXPRESSID_IfcDocumentInformation_ValidUntil))
				If t IsNot Nothing AndAlso TypeOf t Is IfcCalendarDate Then Return DirectCast(t, IfcCalendarDate) Else Return Nothing
			End Get
			Set(value As IfcCalendarDate)
				SetReferencedRow(EXPRESSID_IfcDocumentInformation_ValidUntil, value.Row)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property Confidentiality() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDocumentInformation_Confidentiality)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDocumentInformation_Confidentiality, value)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property Status() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDocumentInformation_Status)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDocumentInformation_Status, value)
			End Set
		End Property


	End Class
End Namespace
