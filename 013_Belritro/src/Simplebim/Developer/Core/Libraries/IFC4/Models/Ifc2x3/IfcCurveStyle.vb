' Wraps an IfcCurveStyle row whose font and colour references are exposed as untyped Ifc2x3Base
' wrappers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcCurveStyle
        Inherits IfcPresentationStyle

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Tables.IfcCurveStyle)
            Me.SetTable(table, False)
        End Sub


        ''' <summary>
        ''' Unlike the typed reference properties, this getter does no type check. It returns
        ''' whatever the Factory gives for the referenced row, so callers must test the concrete
        ''' type themselves.
        ''' </summary>
        Public Property CurveFont As Ifc2x3Base
            Get
                Return Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcCurveStyle_CurveFont))
            End Get
            Set(value As Ifc2x3Base)
                Me.SetReferencedRow(Columns.IfcCurveStyle_CurveFont, value.Row)
            End Set
        End Property

        Public Property CurveColour As Ifc2x3Base
            Get
                Return Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcCurveStyle_CurveColour))
            End Get
            Set(value As Ifc2x3Base)
                Me.SetReferencedRow(Columns.IfcCurveStyle_CurveColour, value.Row)
            End Set
        End Property

    End Class
End Namespace
