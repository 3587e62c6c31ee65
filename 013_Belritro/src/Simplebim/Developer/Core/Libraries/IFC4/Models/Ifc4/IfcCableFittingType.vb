' Represents a cable fitting type row whose predefined type is stored under
' ATTR.D11_CableFittingTypePredefinedType.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcCableFittingType
        Inherits IfcFlowFittingType

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Looks up the table under LANG.ID_TABLE_IFCCABLEFITTINGTYPE in the given model. It
        ''' attaches that table only after the base constructor has run.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(LANG.ID_TABLE_IFCCABLEFITTINGTYPE)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue(ATTR.D11_CableFittingTypePredefinedType)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(ATTR.D11_CableFittingTypePredefinedType, value)
            End Set
        End Property

    End Class
End Namespace
