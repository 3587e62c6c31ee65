' Wraps a sound value row, exposing its frequency as a nullable Double and its time series as a
' typed reference resolved through Factory; an instance either wraps an existing row or is bound
' to the model's IfcSoundValue table.
Imports DM = Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcSoundValue
        Inherits IfcPropertySetDefinition

#Region "Entity Property"
        Public Property SoundLevelTimeSeries As IfcTimeSeries
            Get
                ' Turns the referenced row into its wrapper; if Factory gives Nothing or a wrapper
                ' of another entity type, the getter returns Nothing instead of failing on the
                ' cast.
                Dim tmpReferencedRow = Factory.GetWrapper(GetReferencedRow("SoundLevelTimeSeries"))
                If tmpReferencedRow IsNot Nothing AndAlso TypeOf tmpReferencedRow Is IfcTimeSeries Then
                    Return DirectCast(tmpReferencedRow, IfcTimeSeries)
                End If
                Return Nothing
            End Get
            Set(value As IfcTimeSeries)
                ' value must not be Nothing, because its Row is read before the reference is
                ' stored.
                SetReferencedRow("SoundLevelTimeSeries", value.Row)
            End Set
        End Property
        Public Property Frequency As Double?
            Get
                Return GetDoubleValue("Frequency")
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged("Frequency", value)
            End Set
        End Property

#End Region

        ''' <summary>
        ''' This constructor is used by Factory method only
        ''' </summary>
        ''' <param name="row"></param>
        Public Sub New(row As DM.Row)
            MyBase.New(row)
        End Sub


        ''' <summary>
        ''' This constructor is used to create an instance from the scratch
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As DM.Model)
            MyBase.New(True)
            Dim table = model.Tables.Item("IfcSoundValue")
            SetTable(table, False)
        End Sub
    End Class
End Namespace
