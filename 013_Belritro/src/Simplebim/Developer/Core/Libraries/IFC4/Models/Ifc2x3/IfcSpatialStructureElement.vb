' Abstract base that adds the LongName and CompositionType string columns shared by spatial
' elements such as IfcSpace. Subclasses reach it through either the row constructor or the
' dummy-flag constructor, which their model constructors call with True.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public MustInherit Class IfcSpatialStructureElement
        Inherits IfcProduct


#Region "Entity Property"

        Public Property LongName As String
            Get
                Return GetStringValue("LongName")
            End Get
            Set(value As String)
                SetStringValueIfChanged("LongName", value)
            End Set
        End Property


        ''' <summary>
        ''' Free String; no set of allowed values is checked here.
        ''' </summary>
        Public Property CompositionType As String
            Get
                Return GetStringValue("CompositionType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("CompositionType", value)
            End Set
        End Property

#End Region

        Protected Sub New(row As DataModel.Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

    End Class
End Namespace
