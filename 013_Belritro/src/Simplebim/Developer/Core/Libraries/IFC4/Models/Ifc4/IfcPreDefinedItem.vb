Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    '''An abstract supertype of:
    '''Schema.IfcPreDefinedColour
    '''Schema.IfcPreDefinedCurveFont
    '''Schema.IfcPreDefinedTextFont
    ''' </summary>
    Public MustInherit Class IfcPreDefinedItem
        Inherits IfcPresentationItem


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Protected Sub New(ByVal row As Row)
            ' Protected on a MustInherit class; rows are wrapped only through colour and font
            ' subclasses.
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

        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Attribute getters and setters --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Attributes"

        ''' <summary>
        '''A textual label to distinguish this pre-defined item giving the ability to refer to it by name. The Name must be unique (there shall only be one definition for a specific name).
        ''' </summary>
        Public Property Name() As String
            Get
                 ' Shared by all predefined colour and font subclasses through inheritance.
                 Return Me.GetStringValue("Name")
            End Get
            Set
                ' The uniqueness of Name required in the summary is not checked by this setter;
                ' the value is written as given.
                Me.SetStringValueIfChanged("Name", value)
            End Set
        End Property

#End Region
    End Class
End Namespace
