' Abstract base for feature elements that adds no attributes of its own. Its protected
' constructors only forward either an existing row or the construction flag to IfElement.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Logging
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC
Imports Belritro.Simplebim.Developer.Core.Libraries


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcFeatureElement
        Inherits IfcElement

#Region " Constructors "
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The flag is passed straight through; concrete wrappers call this path with True before
        ''' binding their own table.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
#End Region

#Region " Attributes " ' Begin of Objects Attributes


#End Region '' End of Objects Attributes


    End Class
End Namespace
