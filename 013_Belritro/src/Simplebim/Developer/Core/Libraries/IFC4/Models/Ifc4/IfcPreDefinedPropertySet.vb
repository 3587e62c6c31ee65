Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    '''An abstract supertype of:
    '''Schema.IfcMaterialProperties 
    '''Schema.IfcProfileProperties (deprecated) 
    '''Schema.IfcQuantitySet
    ''' </summary>
    Public MustInherit Class IfcPreDefinedPropertySet
        Inherits IfcPropertySetDefinition


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Protected Sub New(ByVal row As Row)
            ' Protected on a MustInherit class; only concrete property set subclasses wrap rows.
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="dummy">Dummy boolean (for overloading)</param>
        Protected Sub New(ByVal dummy As Boolean)
            ' No model constructor here; the concrete subclass binds the table after calling this
            ' overload.
            MyBase.New(dummy)
        End Sub

#End Region
    End Class
End Namespace
