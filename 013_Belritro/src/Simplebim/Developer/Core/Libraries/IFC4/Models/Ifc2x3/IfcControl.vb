' Declares an abstract IfcControl base over IfcObject and a concrete controller type over
' IfcDistributionControlElementType, which adds a PredefinedType string stored in its row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public MustInherit Class IfcControl
        Inherits IfcObject

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

    End Class

    Public Class IfcControllerType
        Inherits IfcDistributionControlElementType

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Runs the Boolean base constructor, then binds to the IfcControllerType table.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(SchemaNames.IfcControllerType)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Read and written as free text; no list of allowed values is enforced here.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.PredefinedType)
            End Get
            Set
                SetStringValueIfChanged(Ifc2x3AttributeNames.PredefinedType, value)
            End Set
        End Property

    End Class

End Namespace
