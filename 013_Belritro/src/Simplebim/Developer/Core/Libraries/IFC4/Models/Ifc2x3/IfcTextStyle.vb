' Wraps an "Ifc2x3::IfcTextStyle" row whose three properties are all references to other rows.
' Each getter resolves the referenced row through Factory.getWrapper and returns the general
' Ifc2x3Base wrapper, and each setter writes the given wrapper's Row back under the same key. The
' keys here equal the property names, unlike the Attr-prefixed keys used in several other
' wrappers.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcTextStyle
    Inherits IfcPresentationStyle


#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataModel.Model)
        MyBase.New(True)
        Const NAME As String = "Ifc2x3::IfcTextStyle"
        Dim tv As DataModel.Table = model.Tables(NAME)
        SetTable(tv, False)
    End Sub

#End Region 'Constructors


#Region "Values"

    ''' <inheritdoc cref="IfcTextStyle"/>
    Public Property TextCharacterAppearance As Ifc2x3Base
        Get
            Return Factory.getWrapper(GetReferencedRow("TextCharacterAppearance"))
        End Get
        Set
            ' Value.Row is dereferenced first, so assigning Nothing throws here and leaves the
            ' stored reference unchanged.
            SetReferencedRow("TextCharacterAppearance", Value.Row)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTextStyle"/>
    Public Property TextStyle As Ifc2x3Base
        Get
            Return Factory.getWrapper(GetReferencedRow("TextStyle"))
        End Get
        Set
            SetReferencedRow("TextStyle", Value.Row)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTextStyle"/>
    Public Property TextFontStyle As Ifc2x3Base
        Get
            Return Factory.getWrapper(GetReferencedRow("TextFontStyle"))
        End Get
        Set
            SetReferencedRow("TextFontStyle", Value.Row)
        End Set
    End Property

#End Region 'Values

End Class
End Namespace
