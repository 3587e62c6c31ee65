' Wraps a composite-curve-segment row that carries one extra numeric field, exposed as a nullable
' Double.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcReparametrisedCompositeCurveSegment
        Inherits IfcCompositeCurveSegment

#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim t As Table = model.Tables(TABLEID_IfcReparametrisedCompositeCurveSegment)
            SetTable(t, False)
        End Sub

#End Region

#Region "Properties"

        Public Property ParamLength As Double?
            Get
                ' The Double? return type allows Nothing, so callers should test HasValue before
                ' using the number.
                Return GetDoubleValue(FIELDID_IfcReparametrisedCompositeCurveSegment_ParamLength)
            End Get
            Set
                ' A Nothing value is passed on unchanged to SetDoubleValueIfChanged rather than
                ' being turned into zero.
                SetDoubleValueIfChanged(FIELDID_IfcReparametrisedCompositeCurveSegment_ParamLength, Value)
            End Set
        End Property

#End Region

    End Class

End Namespace
