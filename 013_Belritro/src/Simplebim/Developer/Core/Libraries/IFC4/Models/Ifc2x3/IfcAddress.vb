' Abstract base for IFC2x3 address wrappers, holding the purpose, description and user-defined
' purpose columns its subclasses share. It has no model constructor, so a table is bound only once
' a concrete subclass calls SetTable after passing the dummy flag up.
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public MustInherit Class IfcAddress
    Inherits Ifc2x3Base

    Protected Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The flag itself is ignored; the dummy chain of address subclasses ends here, in the
    ''' parameterless Ifc2x3Base constructor.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New()
    End Sub

#Region "Datacube wrapped properties"

    Public Property Purpose As String
        Get
            Return GetStringValue(Ifc2x3PrivateConstants.CColumnPurpose)
        End Get
        Set(value As String)
            SetStringValueIfChanged(Ifc2x3PrivateConstants.CColumnPurpose, value)
        End Set
    End Property

    Public Property Description As String
        Get
            Return GetStringValue(Ifc2x3PrivateConstants.CColumnDescription)
        End Get
        Set(value As String)
            SetStringValueIfChanged(Ifc2x3PrivateConstants.CColumnDescription, value)
        End Set
    End Property

    ''' <summary>
    ''' Kept in its own column beside Purpose; the wrapper does not tie one value to the other.
    ''' </summary>
    Public Property UserDefinedPurpose As String
        Get
            Return GetStringValue(Ifc2x3PrivateConstants.CColumnUserDefinedPurpose)
        End Get
        Set(value As String)
            SetStringValueIfChanged(Ifc2x3PrivateConstants.CColumnUserDefinedPurpose, value)
        End Set
    End Property

#End Region

End Class
End Namespace
