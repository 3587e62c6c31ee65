' Exposes the parts of a postal address (internal location, postal box, town, region, postal code
' and country) as string properties over a data-cube row. An instance either wraps a row that
' already exists or is attached to the model's table for this entity. After that, each property
' reads and writes its own column through the inherited string helpers. No value is kept in a
' local field, so every read goes back to the row, and the properties can be set in any order once
' construction has finished.
Option Strict Off
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3.IfcPostalAddress is a Semantic data model object
'''</summary>
'''<remarks>
''' <para>ifc ifcpostaladdress ifcaddress Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3 Belritro.Simplebim.Developer.Core.Libraries.IFC2x3</para>
'''</remarks>   ''' <seealso cref="IfcPostalAddress"/>
Public Class IfcPostalAddress
    Inherits IfcAddress

    ''' <summary>
    ''' Wraps a row that is already in the model, passing it straight to the base class with no
    ''' table lookup of its own.
    ''' </summary>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
        MyBase.New(True) ' just set table and RowID - properties will be set for newly created instance
        ' The table is fetched from the given model by this entity's key, so the new instance
        ' belongs to that model only after this lookup and the SetTable call both run.
        Dim IfcPostalAddress_tbl As Table = model.Tables(OMFR_IfcPostalAddress)
        SetTable(IfcPostalAddress_tbl, False)
    End Sub

    ''' <summary>
    ''' Each property below maps to one column: the getter returns the stored string and the setter
    ''' hands the new value to SetStringValueIfChanged, with no validation or trimming of the text
    ''' here.
    ''' </summary>
    Public Property InternalLocation As String
        Get
            Return GetStringValue(OMFR_IfcPostalAddress_InternalLocation)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcPostalAddress_InternalLocation, v)
        End Set
    End Property

    Public Property PostalBox As String
        Get
            Return GetStringValue(OMFR_IfcPostalAddress_PostalBox)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcPostalAddress_PostalBox, v)
        End Set
    End Property

    Public Property Town As String
        Get
            Return GetStringValue(OMFR_IfcPostalAddress_Town)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcPostalAddress_Town, v)
        End Set
    End Property

    Public Property Region As String
        Get
            Return GetStringValue(OMFR_IfcPostalAddress_Region)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcPostalAddress_Region, v)
        End Set
    End Property

    Public Property PostalCode As String
        Get
            Return GetStringValue(OMFR_IfcPostalAddress_PostalCode)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcPostalAddress_PostalCode, v)
        End Set
    End Property

    Public Property Country As String
        Get
            Return GetStringValue(OMFR_IfcPostalAddress_Country)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcPostalAddress_Country, v)
        End Set
    End Property
End Class
End Namespace
