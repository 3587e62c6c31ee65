Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Factories

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>Type definition for IfcStairFlight</summary>
Public Class IfcStairFlight
    Inherits IfcBuildingElement
#Region "Public constructors"
    ''' <summary>Public constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Public constructor for new object</summary>
    ''' <param name="model">Datacube model</param>
    Public Sub New(model As Model)
        ' The base is built without a row first, and the next two lines attach the table. A new
        ' stair flight therefore always lands in the IfcStairFlight table of the given model.
        MyBase.New(True)
        Dim table As Table = model.Tables(IFC4.EntityName.IFC_STAIR_FLIGHT)
        SetTable(table, False)
    End Sub
#End Region

#Region "Public properties"
    ''' <summary>Number of risers</summary>
    ''' <value>Optional positive number</value>
    Public Property NumberOfRiser() As Integer?
        Get
            ' Nothing means no riser count is stored. The setter passes any Integer through, so
            ' the positive range in the summary is left to callers.
            Return GetIntegerValue(Fields.IFC_NUMBER_OF_RISER)
        End Get
        Set
            SetIntegerValueIfChanged(Fields.IFC_NUMBER_OF_RISER, Value)
        End Set
    End Property
    ''' <summary>Number of treads</summary>
    ''' <value>Optional positive number</value>
    Public Property NumberOfTreads() As Integer?
        Get
            Return GetIntegerValue(Fields.IFC_NUMBER_OF_TREADS)
        End Get
        Set
            SetIntegerValueIfChanged(Fields.IFC_NUMBER_OF_TREADS, Value)
        End Set
    End Property
#End Region
End Class

''' <summary>Type definition for IfcStairFlightType</summary>
Public Class IfcStairFlightType
    Inherits IfcBuildingElementType

#Region "Public constructors"
    ''' <summary>Public constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Public constructor for new object</summary>
    ''' <param name="model">Datacube model</param>
    Public Sub New(model As Model)
        ' This uses the same order as IfcStairFlight: build without a row, then bind to the
        ' IfcStairFlightType table of the model.
        MyBase.New(True)
        Dim table As Table = model.Tables(IFC4.EntityName.IFC_STAIR_FLIGHT_TYPE)
        SetTable(table, False)
    End Sub
#End Region

#Region "Public properties"
    ''' <summary>Predefined type</summary>
    ''' <value>Optional IfcStairFlightTypeEnum</value>
    Public Property PredefinedType() As String
        Get
            Return GetStringValue(Fields.IFC_PREDEFINED_TYPE)
        End Get
        Set
            SetStringValueIfChanged(Fields.IFC_PREDEFINED_TYPE, Value)
        End Set
    End Property
#End Region
End Class
End Namespace
