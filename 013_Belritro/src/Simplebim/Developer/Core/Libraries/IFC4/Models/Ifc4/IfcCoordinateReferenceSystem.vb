' Abstract base for coordinate reference systems that exposes four text fields. Each field is read
' and written through the inherited string helpers under a column of the same name. Concrete
' subclasses choose one of the two protected constructors, either to wrap a row or to start
' unbound.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public MustInherit Class IfcCoordinateReferenceSystem

        Inherits Ifc4Base

#Region "constructors"

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The Boolean is never read and only separates this overload from the Row one. The call
        ''' goes to the parameterless base constructor.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New()
        End Sub

#End Region

#Region "properties"

        Public Property Name As String
            Get
                Return GetStringValue("Name")
            End Get
            Set
                SetStringValueIfChanged("Name", Value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetStringValue("Description")
            End Get
            Set
                SetStringValueIfChanged("Description", Value)
            End Set
        End Property

        Public Property GeodeticDatum As String
            Get
                Return GetStringValue("GeodeticDatum")
            End Get
            Set
                SetStringValueIfChanged("GeodeticDatum", Value)
            End Set
        End Property

        Public Property VerticalDatum As String
            Get
                Return GetStringValue("VerticalDatum")
            End Get
            Set
                SetStringValueIfChanged("VerticalDatum", Value)
            End Set
        End Property

#End Region

    End Class
End Namespace
