' Wraps one table row as a distribution port and exposes its flow direction, predefined type and
' system type as strings. An instance either wraps a row that already exists or is made from a
' model and bound to its entity table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcDistributionPort
        Inherits IfcPort

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub


        ''' <summary>
        ''' Uses the Boolean base constructor because no row exists yet, then takes the table at
        ''' ENTITY_TABLE_INDEX from the model and attaches it with SetTable.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(ENTITY_TABLE_INDEX)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' This property returns the FlowDirection attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property FlowDirection As String
            Get
                ' These attributes are plain strings read by property key, so nothing here limits
                ' them to the values the schema allows.
                Return GetStringValue(FlowDirectionProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(FlowDirectionProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the PredefinedType attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property PredefinedType As String
            Get
                Return GetStringValue(PredefinedTypeProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(PredefinedTypeProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the SystemType attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property SystemType As String
            Get
                Return GetStringValue(SystemTypeProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(SystemTypeProperty, value)
            End Set
        End Property


    End Class
End Namespace
