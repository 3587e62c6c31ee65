Option Strict Off
Option Explicit On


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' Entity <c>IfcAnnotation</c>
''' </summary>
''' 
''' <remarks>
''' IfcAnnotation (<see cref="Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcProduct"/>)
''' An annotation is information that is added to the model, such as text or dimensions, without being a physical element itself.
''' </remarks>
Public Class IfcAnnotation
    Inherits IfcProduct

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcAnnotation"/>  from <see cref="DataCube.DataModel.Row"/>
    ''' </summary>
    ''' <param name="row">The row to construct the object from</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcAnnotation"/> 
    ''' </summary>
    ''' <param name="model">The model to construct the object in</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(model As DataCube.DataModel.Model)
        ' Uses the base overload for new instances rather than the row one; the table is bound
        ' separately below.
        MyBase.New(True)

        ' The key must match the name under which the model keeps this entity's table. This class
        ' adds no attributes of its own.
        Dim table As DataCube.DataModel.Table = model.Tables("Ifc4IfcAnnotation")
        SetTable(table, False)
    End Sub

#End Region

End Class
End Namespace
