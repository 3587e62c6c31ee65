' Wraps a text-style row that holds three references and a nullable flag. Two reference getters
' narrow the factory wrapper with TryCast and return Nothing on a type mismatch, while
' TextFontStyle returns whatever Ifc4Base wrapper the row references. Every reference setter
' stores value.Row, so it dereferences its argument and cannot take Nothing.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcTextStyle
        Inherits IfcPresentationStyle

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcTableD.TEXTSTYLE)
            SetTable(table, False)
        End Sub

        Public Property [TextCharacterAppearance] As IfcTextStyleForDefinedFont
        Get
            Return TryCast(Factory.GetWrapper(GetReferencedRow(IfcTableD.TEXTSTYLE_TEXT_CHARACTER_APPEARANCE)), IfcTextStyleForDefinedFont)
        End Get
        Set(value As IfcTextStyleForDefinedFont)
            SetReferencedRow(IfcTableD.TEXTSTYLE_TEXT_CHARACTER_APPEARANCE, value.Row)
        End Set
        End Property
        Public Property [TextStyle] As IfcTextStyleTextModel
        Get
            Return TryCast(Factory.GetWrapper(GetReferencedRow(IfcTableD.TEXTSTYLE_TEXT_STYLE)), IfcTextStyleTextModel)
        End Get
        Set(value As IfcTextStyleTextModel)
            SetReferencedRow(IfcTableD.TEXTSTYLE_TEXT_STYLE, value.Row)
        End Set
        End Property
        Public Property [TextFontStyle] As Ifc4Base
        Get
            Return Factory.GetWrapper(GetReferencedRow(IfcTableD.TEXTSTYLE_TEXT_FONT_STYLE))
        End Get
        Set(value As Ifc4Base)
            SetReferencedRow(IfcTableD.TEXTSTYLE_TEXT_FONT_STYLE, value.Row)
        End Set
        End Property
        ''' <summary>
        ''' As a Boolean?, this property lets a caller pass Nothing to the IfChanged setter as well
        ''' as True or False.
        ''' </summary>
        Public Property [ModelOrDraughting] As Boolean?
        Get
            Return GetBooleanValue(IfcTableD.TEXTSTYLE_MODEL_OR_DRAUGHTING)
        End Get
        Set(value As Boolean?)
            SetBooleanValueIfChanged(IfcTableD.TEXTSTYLE_MODEL_OR_DRAUGHTING, value)
        End Set
        End Property
    End Class
End Namespace
