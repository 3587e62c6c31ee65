Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    '''An abstract supertype of:
    '''Schema.IfcDerivedProperties
    '''Schema.IfcPreDefinedPropertySet
    ''' </summary>
    Public MustInherit Class IfcPreDefinedProperties
        Inherits IfcPropertyAbstraction


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Protected Sub New(ByVal row As Row)
            ' Protected on a MustInherit class, so rows are wrapped only through concrete
            ' subclasses.
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="dummy">Dummy boolean (for overloading)</param>
        Protected Sub New(ByVal dummy As Boolean)
            ' No model constructor here; the concrete subclass selects the table after calling
            ' this overload.
            MyBase.New(dummy)
        End Sub

#End Region
    End Class
End Namespace
