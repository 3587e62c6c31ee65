Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    '''The IfcPostalAddress is used to hold information related to the location of an office or similar. It shall be derived from the general IfcAddress. Its primary purpose is to provide data that is recognized and required by postal authorities.
    ''' </summary>
    Public Class IfcPostalAddress
        Inherits IfcAddress


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="model">A model, which is default table container</param>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)

            ' Binds to the IfcPostalAddress table under the IFC4 module; the name must match the
            ' model's table.
            Dim table As Table = model.Tables("IfcPostalAddress")
            SetTable(table, False)
        End Sub

#End Region

        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Attribute getters and setters --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Attributes"

        ''' <summary>
        '''Used for postal address, where it is required to address the parcel mail to an appropriate internal location, before directing them to a street address.
        ''' </summary>
        Public Property InternalLocation() As String
            Get
                 ' Each address part is a separate string column. No setter here checks format or
                 ' requires any part, so an address can hold any subset of them.
                 Return Me.GetStringValue("InternalLocation")
            End Get
            Set
                Me.SetStringValueIfChanged("InternalLocation", value)
            End Set
        End Property

        ''' <summary>
        '''The post office box of the postal address.
        ''' </summary>
        Public Property PostalBox() As String
            Get
                 Return Me.GetStringValue("PostalBox")
            End Get
            Set
                Me.SetStringValueIfChanged("PostalBox", value)
            End Set
        End Property

        ''' <summary>
        '''The town of the postal address.
        ''' </summary>
        Public Property Town() As String
            Get
                 Return Me.GetStringValue("Town")
            End Get
            Set
                Me.SetStringValueIfChanged("Town", value)
            End Set
        End Property

        ''' <summary>
        '''The region of the postal address.
        ''' </summary>
        Public Property Region() As String
            Get
                 ' Stored as free text; no list of regions is checked.
                 Return Me.GetStringValue("Region")
            End Get
            Set
                Me.SetStringValueIfChanged("Region", value)
            End Set
        End Property

        ''' <summary>
        '''The postal code of the postal address. Note that a mail code within the United States of America would be ‘zip code’.
        ''' </summary>
        Public Property PostalCode() As String
            Get
                 ' Kept as a string, so codes with leading zeros or letters are stored exactly as
                 ' given.
                 Return Me.GetStringValue("PostalCode")
            End Get
            Set
                Me.SetStringValueIfChanged("PostalCode", value)
            End Set
        End Property

        ''' <summary>
        '''The country of the postal address.
        ''' </summary>
        Public Property Country() As String
            Get
                 ' Free text with no check against country codes or names.
                 Return Me.GetStringValue("Country")
            End Get
            Set
                Me.SetStringValueIfChanged("Country", value)
            End Set
        End Property

#End Region
    End Class
End Namespace
