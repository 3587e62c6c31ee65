' Wraps a row of the IfcPermeableCoveringProperties table as a typed IFC 2x3 object and reads and
' writes its columns through base-class accessors. Attribute names come from the matching
' IFC4.Models.IFC definition class, so the wrapper and the table share one source of column names.
' OperationType and PanelPosition are plain strings. ShapeAspectStyle is stored as a row
' reference, and Factory turns it back into a typed wrapper on each read.
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcPermeableCoveringProperties

        Inherits IfcPropertySetDefinition
#Region "Constructors"
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' MyBase.New(True) uses the base constructor that takes no row, so the table has to be
            ' attached afterwards with SetTable.
            MyBase.New(True)

            Dim table As Table = model.Tables(IFC4.Models.IFC.IfcPermeableCoveringProperties.TABELNAME)
            Me.SetTable(table, False)
        End Sub

#End Region

#Region "Properties"
        Public Property OperationType As String
            Get
                Return GetStringValue(IFC4.Models.IFC.IfcPermeableCoveringProperties.OperationTypeAttributeName)
            End Get
            Set(value As String)
                SetStringValueIfChanged(IFC4.Models.IFC.IfcPermeableCoveringProperties.OperationTypeAttributeName, value)
            End Set
        End Property

        Public Property PanelPosition As String
            Get
                Return GetStringValue(IFC4.Models.IFC.IfcPermeableCoveringProperties.PanelPositionAttributeName)
            End Get
            Set(value As String)
                SetStringValueIfChanged(IFC4.Models.IFC.IfcPermeableCoveringProperties.PanelPositionAttributeName, value)
            End Set
        End Property

        Public Property ShapeAspectStyle As IfcShapeAspect
            Get
                Dim theValue As IfcShapeAspect
                Dim internalWrapper As Ifc2x3Base
                internalWrapper = Factory.GetWrapper(GetReferencedRow(IFC4.Models.IFC.IfcPermeableCoveringProperties.ShapeAspectStyleAttributeName))

                ' The getter returns Nothing both when no row is referenced and when the
                ' referenced row wraps to some other type, so callers cannot tell these two cases
                ' apart.
                If internalWrapper Is Nothing = False AndAlso TypeOf internalWrapper Is IfcShapeAspect Then
                    theValue = CType(internalWrapper, IfcShapeAspect)
                Else
                    theValue = Nothing
                End If

                Return theValue
            End Get
            Set(value As IfcShapeAspect)
                SetReferencedRow(IFC4.Models.IFC.IfcPermeableCoveringProperties.ShapeAspectStyleAttributeName, value.Row)
            End Set
        End Property


#End Region
    End Class

End Namespace
