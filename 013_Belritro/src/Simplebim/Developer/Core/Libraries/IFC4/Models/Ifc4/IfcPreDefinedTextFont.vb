Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    '''A type that captures information about pre-defined fonts.
    ''' </summary>
    Public MustInherit Class IfcPreDefinedTextFont
        Inherits IfcPreDefinedItem


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Protected Sub New(ByVal row As Row)
            ' Protected on a MustInherit class, so only concrete text font subclasses wrap rows.
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="dummy">Dummy boolean (for overloading)</param>
        Protected Sub New(ByVal dummy As Boolean)
            ' No model constructor here; the concrete subclass picks the table.
            MyBase.New(dummy)
        End Sub

#End Region
    End Class
End Namespace
