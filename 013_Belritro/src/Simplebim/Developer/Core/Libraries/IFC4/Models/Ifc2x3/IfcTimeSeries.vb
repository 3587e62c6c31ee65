' Serves as the abstract base for time series row wrappers, so it is only ever instantiated
' through a derived class. Its constructors are Protected. The Row overload binds to an existing
' row, while the Boolean overload lets a derived class's model constructor skip binding. String
' attributes go through the string accessors by attribute index. StartTime, EndTime and Unit hold
' row references that are wrapped on read and unwrapped on write.
Option Explicit On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    ''' <summary>
    ''' IfcTimeSeries
    ''' </summary>
    Public MustInherit Class IfcTimeSeries
        Inherits Ifc2x3Base

        ''' <summary>
        ''' Standard constructor for bound DataModel-Rows.
        ''' </summary>
        Protected Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Constructor for the derived classes
        ''' to prevent multiple constructors with one parameter.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            ' The dummy flag is not used here; only the choice of overload matters. A derived
            ' constructor that uses this overload is expected to assign the table afterwards, as
            ' the model constructors elsewhere do with SetTable.
            MyBase.New()
        End Sub

        ''' <summary>
        ''' IfcTimeSeries.Name
        ''' </summary>
        Public Property Name As String
            Get
                Return GetStringValue(CInt(IfcTimeSeriesAttribute.Name))
            End Get
            Set(value As String)
                SetStringValueIfChanged(CInt(IfcTimeSeriesAttribute.Name), value)
            End Set
        End Property

        ''' <summary>
        ''' IfcTimeSeries.Description
        ''' </summary>
        Public Property Description As String
            Get
                Return GetStringValue(CInt(IfcTimeSeriesAttribute.Description))
            End Get
            Set(value As String)
                SetStringValueIfChanged(CInt(IfcTimeSeriesAttribute.Description), value)
            End Set
        End Property

        ''' <summary>
        ''' IfcTimeSeries.StartTime
        ''' </summary>
        Public Property StartTime As Ifc2x3Base
            Get
                ' The result is returned as whatever Ifc2x3Base Factory.GetWrapper yields, with no
                ' type filter. Callers must therefore check the concrete type themselves.
                Return Factory.GetWrapper(GetReferencedRow(CInt(IfcTimeSeriesAttribute.StartTime)))
            End Get
            Set(value As Ifc2x3Base)
                ' The value must not be Nothing, because its Row is read to store the reference.
                SetReferencedRow(CInt(IfcTimeSeriesAttribute.StartTime), value.Row)
            End Set
        End Property

        ''' <summary>
        ''' IfcTimeSeries.EndTime
        ''' </summary>
        Public Property EndTime As Ifc2x3Base
            Get
                Return Factory.GetWrapper(GetReferencedRow(CInt(IfcTimeSeriesAttribute.EndTime)))
            End Get
            Set(value As Ifc2x3Base)
                SetReferencedRow(CInt(IfcTimeSeriesAttribute.EndTime), value.Row)
            End Set
        End Property

        ''' <summary>
        ''' IfcTimeSeries.TimeSeriesDataType
        ''' </summary>
        Public Property TimeSeriesDataType As String
            Get
                Return GetStringValue(CInt(IfcTimeSeriesAttribute.TimeSeriesDataType))
            End Get
            Set(value As String)
                ' TimeSeriesDataType and DataOrigin are kept as plain strings, and this class does
                ' not check their values.
                SetStringValueIfChanged(CInt(IfcTimeSeriesAttribute.TimeSeriesDataType), value)
            End Set
        End Property

        ''' <summary>
        ''' IfcTimeSeries.DataOrigin
        ''' </summary>
        Public Property DataOrigin As String
            Get
                Return GetStringValue(CInt(IfcTimeSeriesAttribute.DataOrigin))
            End Get
            Set(value As String)
                SetStringValueIfChanged(CInt(IfcTimeSeriesAttribute.DataOrigin), value)
            End Set
        End Property

        ''' <summary>
        ''' IfcTimeSeries.UserDefinedDataOrigin
        ''' </summary>
        Public Property UserDefinedDataOrigin As String
            Get
                Return GetStringValue(CInt(IfcTimeSeriesAttribute.UserDefinedDataOrigin))
            End Get
            Set(value As String)
                SetStringValueIfChanged(CInt(IfcTimeSeriesAttribute.UserDefinedDataOrigin), value)
            End Set
        End Property

        ''' <summary>
        ''' IfcTimeSeries.Unit
        ''' </summary>
        Public Property Unit As Ifc2x3Base
            Get
                ' Unit is likewise untyped: it returns whatever Factory.GetWrapper gives for the
                ' referenced row.
                Return Factory.GetWrapper(GetReferencedRow(CInt(IfcTimeSeriesAttribute.Unit)))
            End Get
            Set(value As Ifc2x3Base)
                ' As with StartTime and EndTime, the value must be non-Nothing, since only its Row
                ' is stored.
                SetReferencedRow(CInt(IfcTimeSeriesAttribute.Unit), value.Row)
            End Set
        End Property


    End Class


End Namespace
