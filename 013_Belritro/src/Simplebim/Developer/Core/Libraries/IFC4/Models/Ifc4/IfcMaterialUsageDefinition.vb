Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the abstract IFC data type IfcMaterialUsageDefinition.
    ''' </summary> 
    Public MustInherit Class IfcMaterialUsageDefinition
        Inherits Ifc4Base


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMaterialUsageDefinition in the specified row
        ''' </summary>
        Protected Sub New(ByVal row As Row)
            'call super class constructor 
            MyBase.New(row)

        End Sub

        ''' <summary>
        ''' Creates member in a new row</summary> 
        ''' <param name="dummy">Dummy parameter as a overload identifier for internal use only. Just ignore</param>
        Protected Sub New(ByVal dummy As Boolean)
            'call super class constructor 
            MyBase.New()

        End Sub

#End Region

    End Class

End Namespace
