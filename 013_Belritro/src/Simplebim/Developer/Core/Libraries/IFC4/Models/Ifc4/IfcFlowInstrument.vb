Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  ''' <summary>
  ''' Derives from IfcDistributionControlElement, not IfcDistributionFlowElement. It is outside the
  ''' flow-element chain that IfcFlowMeter and the terminals use, and it has no base PredefinedType
  ''' from there.
  ''' </summary>
  Public Class IfcFlowInstrument
    Inherits IfcDistributionControlElement
    ''' <summary>
    ''' Constructor of the IfcFlowInstrument, if this constructor is used, then the new entity 
    ''' is added to the respective IfcFlowInstrument table. No other instantiation shall be used, if the entity 
    ''' that will hold the newly instantiated object does not exists yet, else an exception will be thrown.
    ''' </summary>
    ''' <param name="row"> The Data Cube's row that will wrap this class instance. </param>
    ''' <exception cref="Exception"> If the row does not originate from an IfcFlowInstrument table. </exception>
    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Constructor of the IfcFlowInstrument, if this constructor is used, then the new entity 
    ''' is added to the respective IfcFlowInstrument table and a new IfcFlowInstrument is instantiated in the 
    ''' Data Cube. As for every instantiation, if this constructor is used to create the object, an exception 
    ''' will be thrown if the respective entity table does not exist within the model's Data Cube.
    ''' </summary>
    ''' <param name="model">The model containing the IfcFlowInstrument table.</param>
    ''' <exception cref="Exception"> If the model does not contain a IfcFlowInstrument table.</exception>
    Public Sub New(ByVal model As Model)
      ' Uses the dummy base constructor so that no parent table is bound before this class's own
      ' table is bound on the next lines.
      MyBase.New(True)
      Dim tableIfcFlowInstrument As Table = model.Tables.Item(492460)
      Me.SetTable(tableIfcFlowInstrument, False)
    End Sub

    ''' <summary>
    ''' Identifies the predefined types of a control element type from which the type required
    ''' may be set.
    ''' </summary>
    Public Property PredefinedType As String
      Get
        ' The getter and setter share one column key. Change both together, or reads and writes
        ' will go to different columns.
        Return Me.GetStringValue(79074)
      End Get
      Set(ByVal value As String)
        Me.SetStringValueIfChanged(79074, value)
      End Set
    End Property

  End Class

End Namespace
