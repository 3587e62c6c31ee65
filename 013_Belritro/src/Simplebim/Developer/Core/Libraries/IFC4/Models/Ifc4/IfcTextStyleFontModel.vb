' Wraps a font-model row as a subclass of IfcPreDefinedTextFont, adding font style, variant and
' weight as string columns. Construction either takes a row or binds to the model's
' TEXTSTYLEFONTMODEL table after the base is built with the True flag. Each property reads with
' GetStringValue and writes with SetStringValueIfChanged on its own IfcTableD column, and this
' class does no validation of the strings.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcTextStyleFontModel
        Inherits IfcPreDefinedTextFont

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcTableD.TEXTSTYLEFONTMODEL)
            SetTable(table, False)
        End Sub

        Public Property [FontStyle] As String
        Get
            Return GetStringValue(IfcTableD.TEXTSTYLEFONTMODEL_FONT_STYLE)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IfcTableD.TEXTSTYLEFONTMODEL_FONT_STYLE, value)
        End Set
        End Property
        Public Property [FontVariant] As String
        Get
            Return GetStringValue(IfcTableD.TEXTSTYLEFONTMODEL_FONT_VARIANT)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IfcTableD.TEXTSTYLEFONTMODEL_FONT_VARIANT, value)
        End Set
        End Property
        Public Property [FontWeight] As String
        Get
            Return GetStringValue(IfcTableD.TEXTSTYLEFONTMODEL_FONT_WEIGHT)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IfcTableD.TEXTSTYLEFONTMODEL_FONT_WEIGHT, value)
        End Set
        End Property
    End Class
End Namespace
