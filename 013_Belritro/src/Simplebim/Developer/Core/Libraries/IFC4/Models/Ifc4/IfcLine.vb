' Wraps a line row made of two references, Pnt and Dir. Each getter turns the stored row back into
' a wrapper with Factory.GetWrapper and returns Nothing if it is not of the expected class. Each
' setter stores the given wrapper's Row, so it needs a value that is not Nothing.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.FactoryIfc4
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcLine
        Inherits IfcCurve

        Public Sub New(ByVal row As Row)

            MyBase.New(row)

        End Sub

        Public Sub New(ByVal model As Model)

            MyBase.New(True)
            Dim table As Table = model.Tables(IfcLineTable)
            SetTable(table, False)

        End Sub

        Public Property Pnt() As IfcCartesianPoint

            Get
                Dim value As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IfcLinePntName))
                If (value IsNot Nothing) AndAlso TypeOf value Is IfcCartesianPoint Then Return DirectCast(value, IfcCartesianPoint) Else Return Nothing
            End Get
            Set(ByVal value As IfcCartesianPoint)

                SetReferencedRow(IfcLinePntName, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Dir holds an IfcVector wrapper, not an IfcDirection as the light-source Orientation
        ''' properties do.
        ''' </summary>
        Public Property Dir() As IfcVector

            Get
                Dim value As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IfcLineDirName))
                If (value IsNot Nothing) AndAlso TypeOf value Is IfcVector Then Return DirectCast(value, IfcVector) Else Return Nothing
            End Get
            Set(ByVal value As IfcVector)

                SetReferencedRow(IfcLineDirName, value.Row)
            End Set
        End Property

    End Class

End Namespace
