Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>IfcSchedulingTime is the abstract supertype of time definitions used in scheduling.</summary>
Public MustInherit Class IfcSchedulingTime
    Inherits Ifc4Base

    ''' <summary>Instantiate IfcSchedulingTime wrapper using data from a Row, usually supplied by a instance IfcSchedulingTime component</summary>
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The flag is ignored. It only separates this overload from the Row one, letting concrete
    ''' subclasses start without a row and bind their own table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Optional name of the time definition.
    ''' </summary>
    Public Property Name As String
        Get
            Return GetStringValue(AttributeNames.Name)
        End Get
        Set(value As String)
            SetStringValueIfChanged(AttributeNames.Name, value)
        End Set
    End Property

    ''' <summary>
    ''' Origin of the time data.
    ''' </summary>
    Public Property [DataOrigin] As String
        Get
            Return GetStringValue(AttributeNames.DataOrigin)
        End Get
        Set(value As String)
            SetStringValueIfChanged(AttributeNames.DataOrigin, value)
        End Set
    End Property

    ''' <summary>
    ''' Origin of the time data when the value 'USERDEFINED' is given to the DataOrigin attribute.
    ''' </summary>
    Public Property UserDefinedDataOrigin As String
        Get
            Return GetStringValue(AttributeNames.UserDefinedDataOrigin)
        End Get
        Set(value As String)
            ' Stored on its own. Nothing here requires DataOrigin to be USERDEFINED before this is
            ' set, or clears this value when DataOrigin changes.
            SetStringValueIfChanged(AttributeNames.UserDefinedDataOrigin, value)
        End Set
    End Property

End Class
End Namespace
