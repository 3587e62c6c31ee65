' Adds three font string attributes to IfcPreDefinedTextFont for rows of the
' "Ifc2x3::IfcTextStyleFontModel" table. Each property is read and written as a plain string on
' the wrapped row, so no font value is checked at this level.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcTextStyleFontModel
    Inherits IfcPreDefinedTextFont


#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataModel.Model)
        MyBase.New(True)
        Const NAME As String = "Ifc2x3::IfcTextStyleFontModel"
        Dim tv As DataModel.Table = model.Tables(NAME)
        SetTable(tv, False)
    End Sub

#End Region 'Constructors


#Region "Values"

    ''' <inheritdoc cref="IfcTextStyleFontModel"/>
    Public Property FontStyle As String
        Get
            ' None of the three keys is the property name: FontStyle uses "Attr996378",
            ' FontVariant "Attr996458" and FontWeight "Attr996542". Renaming a property keeps its
            ' column, but changing a key here points the property at a different column.
            Return GetStringValue("Attr996378")
        End Get
        Set
            SetStringValueIfChanged("Attr996378", Value)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTextStyleFontModel"/>
    Public Property FontVariant As String
        Get
            Return GetStringValue("Attr996458")
        End Get
        Set
            SetStringValueIfChanged("Attr996458", Value)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTextStyleFontModel"/>
    Public Property FontWeight As String
        Get
            Return GetStringValue("Attr996542")
        End Get
        Set
            SetStringValueIfChanged("Attr996542", Value)
        End Set
    End Property

#End Region 'Values

End Class
End Namespace
