' Abstract base for colour specifications that holds only the optional Name, stored as text in
' attribute 29.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public MustInherit Class IfcColourSpecification
Inherits Ifc2x3Base

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IFCCOLOURSPECIFICATION: * (SUPERTYPE OF (IFCCOLOURRGB))
#End Region
#Region "ATTRIBUTE DEFINITIONS"
    '# Name                 : optional IfcLabel
#End Region
#End Region

#Region "Constructors for Creating"
    Protected Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The Boolean argument is unused; it only separates this overload from the row one, so
    ''' subclasses such as IfcColourRgb can create a new, table-less wrapper through
    ''' MyBase.New(True).
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New()
    End Sub
#End Region

#Region "Row attributes"

#Region "IfcAttribute"
    Public Property Name As String
        Get
            Return GetStringValue(29)
        End Get
        Set(value As String)
            SetStringValueIfChanged(29, value)
        End Set
    End Property
#End Region
#End Region

End Class
End Namespace
