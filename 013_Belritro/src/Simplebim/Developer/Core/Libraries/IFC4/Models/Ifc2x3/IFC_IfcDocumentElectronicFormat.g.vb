Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	' <IfcDocumentElectronicFormat> IfcDocumentElectronicFormat EXPRESS ENTITY
	Public Class IfcDocumentElectronicFormat
		Inherits Ifc2x3Base
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New()
			Dim tbl As Table = model.Tables(EXPRESSID_IfcDocumentElectronicFormat)
			SetTable(tbl, False)
		End Sub

		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property FileExtension() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDocumentElectronicFormat_FileExtension)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDocumentElectronicFormat_FileExtension, value)
			End Set
		End Property

		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property MimeContentType() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDocumentElectronicFormat_MimeContentType)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDocumentElectronicFormat_MimeContentType, value)
			End Set
		End Property


		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property MimeSubtype() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDocumentElectronicFormat_MimeSubtype)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDocumentElectronicFormat_MimeSubtype, value)
			End Set
		End Property


	End Class
End Namespace
