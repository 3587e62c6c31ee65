Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Factory
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Abstract base for profiles defined by parameters. It holds only the 2D placement, and concrete
''' profile types add their own fields.
''' </summary>
Public MustInherit Class IfcParameterizedProfileDef
    Inherits IfcProfileDef

#Region "Constructors"
    ''' <summary>
    ''' For internal use.
    ''' </summary>
    ''' <param name="row">refernece to "ifcparameterizedprofiledef" table row</param>
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Alternative bare bones constructor with no bound table row.
    ''' </summary>
    ''' <param name="dummy">dummy</param>
    ''' <remarks>This method can be used to create a new empty instance.</remarks>
    Protected Sub New(dummy As Boolean)
        ' Binds no table. A subclass calling this must set its own table afterwards, as the Model
        ' constructors of the other wrappers do.
        MyBase.New(dummy)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' position, IfcAxis2Placement2D
    ''' </summary>
    Public Property Position As IfcAxis2Placement2D
        Get
            Dim result As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow("position"))
            ' Returns Nothing unless the referenced row wraps as an IfcAxis2Placement2D.
            If Not result Is Nothing AndAlso TypeOf result Is IfcAxis2Placement2D Then
                Return CType(result, IfcAxis2Placement2D)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcAxis2Placement2D)
            ' value must not be Nothing, since its Row is read.
            SetReferencedRow("position", value.Row)
        End Set
    End Property
#End Region

End Class
End Namespace
