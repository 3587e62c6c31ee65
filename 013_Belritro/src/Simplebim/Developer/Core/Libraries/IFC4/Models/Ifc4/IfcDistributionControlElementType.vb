Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' This class is MustInherit and has only protected constructors, so instances exist only
    ''' through derived type classes. It has no model constructor.
    ''' </summary>
    Public MustInherit Class IfcDistributionControlElementType
        Inherits IfcDistributionElementType

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' This constructor is needed to hide the pseudo default constructor
        ''' </summary>
        ''' <param name="dummy"></param>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

    End Class
End Namespace
