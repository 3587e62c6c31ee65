' Abstract resource wrapper built on IfcObject, adding two string fields. Its constructors are
' protected, so instances come only from subclasses, which pick the table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcResource
        Inherits IfcObject

#Region "Constructors"

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            ' Unlike the representation bases, which run Ifc4Base's parameterless constructor,
            ' this one forwards the flag to IfcObject's own flag constructor.
            MyBase.New(dummy)
        End Sub

#End Region

#Region "Properties"

        Public Property Identification As String
            Get
                Return GetStringValue(FIELDID_IfcResource_Identification)
            End Get
            Set
                ' The text goes through SetStringValueIfChanged, and the property adds no trimming
                ' or validation of its own.
                SetStringValueIfChanged(FIELDID_IfcResource_Identification, Value)
            End Set
        End Property

        Public Property LongDescription As String
            Get
                Return GetStringValue(FIELDID_IfcResource_LongDescription)
            End Get
            Set
                SetStringValueIfChanged(FIELDID_IfcResource_LongDescription, Value)
            End Set
        End Property

#End Region


    End Class

End Namespace
