' Maps a space thermal load property set row to typed properties: one nullable Double ratio,
' several string columns and one time series reference resolved through Factory. Each property
' reads and writes its own column through base-class helpers keyed by the string literal it
' passes, so renaming a property leaves the column it uses unchanged. Instances either wrap a row
' from Factory or are bound to the model's IfcSpaceThermalLoadProperties table.
Imports DM = Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcSpaceThermalLoadProperties
        Inherits IfcPropertySetDefinition

#Region "Entity Property"

        ''' <summary>
        ''' Nullable, so Nothing is a value distinct from 0.0 and callers must check HasValue before
        ''' using it.
        ''' </summary>
        Public Property ApplicableValueRatio As Double?
            Get
                Return GetDoubleValue("ApplicableValueRatio")
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged("ApplicableValueRatio", value)
            End Set
        End Property

        Public Property ThermalLoadSource As String
            Get
                Return GetStringValue("ThermalLoadSource")
            End Get
            Set(value As String)
                SetStringValueIfChanged("ThermalLoadSource", value)
            End Set
        End Property

        Public Property PropertySource As String
            Get
                Return GetStringValue("PropertySource")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PropertySource", value)
            End Set
        End Property

        Public Property SourceDescription As String
            Get
                Return GetStringValue("SourceDescription")
            End Get
            Set(value As String)
                SetStringValueIfChanged("SourceDescription", value)
            End Set
        End Property

        Public Property ThermalLoadTimeSeriesValues As IfcTimeSeries
            Get
                ' Returns Nothing whenever the wrapper from Factory is missing or is not an
                ' IfcTimeSeries, so the result alone does not say which of these happened.
                Dim tmpReferencedRow = Factory.GetWrapper(GetReferencedRow("ThermalLoadTimeSeriesValues"))
                If tmpReferencedRow IsNot Nothing AndAlso TypeOf tmpReferencedRow Is IfcTimeSeries Then
                    Return DirectCast(tmpReferencedRow, IfcTimeSeries)
                End If
                Return Nothing
            End Get
            Set(value As IfcTimeSeries)
                ' value must be a wrapper instance; Nothing throws when its Row is read.
                SetReferencedRow("ThermalLoadTimeSeriesValues", value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Held in its own column beside ThermalLoadSource; no code here links the two, so setting
        ''' one leaves the other as it was.
        ''' </summary>
        Public Property UserDefinedThermalLoadSource As String
            Get
                Return GetStringValue("UserDefinedThermalLoadSource")
            End Get
            Set(value As String)
                SetStringValueIfChanged("UserDefinedThermalLoadSource", value)
            End Set
        End Property

        Public Property UserDefinedPropertySource As String
            Get
                Return GetStringValue("UserDefinedPropertySource")
            End Get
            Set(value As String)
                SetStringValueIfChanged("UserDefinedPropertySource", value)
            End Set
        End Property

        ''' <summary>
        ''' A plain String, so no check against a fixed set of load types is made before writing.
        ''' </summary>
        Public Property ThermalLoadType As String
            Get
                Return GetStringValue("ThermalLoadType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("ThermalLoadType", value)
            End Set
        End Property

#End Region

        ''' <summary>
        ''' This constructor is used by Factory method only
        ''' </summary>
        ''' <param name="row"></param>
        Public Sub New(row As DM.Row)
            ' Factory path: wraps a row that already exists and binds no table here.
            MyBase.New(row)
        End Sub


        ''' <summary>
        ''' This constructor is used to create an instance from the scratch
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As DM.Model)
            ' The dummy flag goes to the base first, as the language requires, and only then is
            ' the table looked up by name and bound.
            MyBase.New(True)
            Dim table = model.Tables.Item("IfcSpaceThermalLoadProperties")
            SetTable(table, False)
        End Sub

    End Class
End Namespace
