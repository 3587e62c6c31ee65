' Abstract feature element subclass with no attributes of its own. Its protected constructors pass
' a row or the construction flag on to IfcFeatureElement unchanged.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Logging
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC
Imports Belritro.Simplebim.Developer.Core.Libraries


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcFeatureElementAddition
        Inherits IfcFeatureElement

#Region " Constructors "
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' This forwards the flag for subclasses that bind a table after construction, in the same
        ''' way concrete wrappers pass True.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
#End Region

#Region " Attributes " ' Begin of Objects Attributes


#End Region '' End of Objects Attributes

    End Class
End Namespace
