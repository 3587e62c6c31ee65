' Presents an IfcSite row as a typed object with a reference latitude and longitude, a land title
' number and one referenced postal address. The coordinates are nullable integers, so the type
' leaves room for an unset value instead of forcing zero.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcSite
        Inherits IfcSpatialStructureElement

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcSite")
            SetTable(table, False)
        End Sub


        Public Property RefLatitude As Integer?
            Get
                ' Assigning Nothing passes Nothing on to the setter helper; it is not turned into
                ' zero here.
                Return GetIntegerValue("RefLatitude")
            End Get
            Set(value As Integer?)
                SetIntegerValueIfChanged("RefLatitude", value)
            End Set
        End Property

        Public Property RefLongitude As Integer?
            Get
                Return GetIntegerValue("RefLongitude")
            End Get
            Set(value As Integer?)
                SetIntegerValueIfChanged("RefLongitude", value)
            End Set
        End Property

        Public Property LandTitleNumber As String
            Get
                Return GetStringValue("LandTitleNumber")
            End Get
            Set(value As String)
                SetStringValueIfChanged("LandTitleNumber", value)
            End Set
        End Property

        Public Property SiteAddress As IfcPostalAddress
            Get
                ' Yields Nothing when the referenced row wraps to anything other than
                ' IfcPostalAddress.
                Return TryCast(Factory.GetWrapper(GetReferencedRow("SiteAddress")), IfcPostalAddress)
            End Get
            Set(value As IfcPostalAddress)
                ' value.Row is read first, so clearing the address by assigning Nothing throws
                ' NullReferenceException.
                SetReferencedRow("SiteAddress", value.Row)
            End Set
        End Property

    End Class

End Namespace
