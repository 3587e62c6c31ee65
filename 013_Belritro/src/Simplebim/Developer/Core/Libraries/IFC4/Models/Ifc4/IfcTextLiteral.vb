' Wraps a text-literal row with its literal string, a path string and a placement reference.
' Unlike the tendon classes it also has a protected Boolean constructor, which the Model
' constructor of IfcTextLiteralWithExtent reaches through MyBase.New(True).
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcTextLiteral
        Inherits IfcGeometricRepresentationItem

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcTableD.TEXTLITERAL)
            SetTable(table, False)
        End Sub

        Public Property [Literal] As String
        Get
            Return GetStringValue(IfcTableD.TEXTLITERAL_LITERAL)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IfcTableD.TEXTLITERAL_LITERAL, value)
        End Set
        End Property
        Public Property [Placement] As Ifc4Base
        Get
            ' Placement returns the factory wrapper without a cast, so whatever wrapper type the
            ' referenced row maps to comes back as Ifc4Base. The setter reads value.Row and
            ' therefore needs a non-Nothing argument.
            Return Factory.GetWrapper(GetReferencedRow(IfcTableD.TEXTLITERAL_PLACEMENT))
        End Get
        Set(value As Ifc4Base)
            SetReferencedRow(IfcTableD.TEXTLITERAL_PLACEMENT, value.Row)
        End Set
        End Property
        Public Property [Path] As String
        Get
            Return GetStringValue(IfcTableD.TEXTLITERAL_PATH)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IfcTableD.TEXTLITERAL_PATH, value)
        End Set
        End Property
    End Class
End Namespace
