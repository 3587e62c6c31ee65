' Abstract base that gives subclasses string access to the Location, Identification and Name
' columns, each read and written by its literal column name.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcExternalReference
    Inherits Ifc4Base
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property Location As String
        Get
            Return Me.GetStringValue("Location")
        End Get
        Set
            Me.SetStringValueIfChanged("Location", Value)
        End Set
    End Property
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property Identification As String
        Get
            Return Me.GetStringValue("Identification")
        End Get
        Set
            Me.SetStringValueIfChanged("Identification", Value)
        End Set
    End Property
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property Name As String
        Get
            Return Me.GetStringValue("Name")
        End Get
        Set
            Me.SetStringValueIfChanged("Name", Value)
        End Set
    End Property
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(dummy As Boolean)
        ' The dummy flag is not passed on; the parameterless Ifc4Base constructor runs, and the
        ' subclasses then attach their table with SetTable.
        MyBase.New()
    End Sub
End Class
End Namespace
