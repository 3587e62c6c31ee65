' Wraps one row of the IFC4 IfcTelecomAddress table and adds a pager number and a home page string
' to IfcAddress. Construction either adopts an existing row, or runs the base Boolean constructor
' and then binds to the model's IfcTelecomAddress table. Each property reads or writes one string
' column through the typed base helpers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTelecomAddress
    Inherits IfcAddress

#Region "Constructors"
    ''' <summary>
    ''' Creation inside a model
    ''' </summary>
    ''' <param name="row"></param>

    Public Sub New(row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Creation inside a model, convenience.
    ''' </summary>
    ''' <param name="model"></param>
    Public Sub New(model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        'Class initialization code
        Me.SetTable(model.Tables(Ifc4Schema.Ifc4_IfcTelecomAddress), False)
    End Sub

#End Region

#Region "Class specific code"

#End Region

#Region "Supertype attributes implementation"

#Region "Supertype inverse reference accessors"
#End Region

#Region "Local inverse reference accessors"
#End Region

#End Region

#Region "Class properties"


    ''' <summary>
    ''' The pager number is kept as text, so leading zeros and symbols survive unchanged and no
    ''' format check is applied.
    ''' </summary>
    Public Property PagerNumber As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTelecomAddress_PagerNumber)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTelecomAddress_PagerNumber, value)
        End Set
    End Property

    ''' <summary>
    ''' The home page value is an unchecked string. Nothing parses or validates it as a link when it
    ''' is set.
    ''' </summary>
    Public Property WWWHomePageURL As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTelecomAddress_WWWHomePageURL)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTelecomAddress_WWWHomePageURL, value)
        End Set
    End Property

#End Region

End Class
End Namespace
