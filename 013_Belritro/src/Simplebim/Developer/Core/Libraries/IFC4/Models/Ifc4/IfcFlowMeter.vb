Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  ''' <summary>
  ''' Inherits IfcFlowController. That class's model constructor binds the controller table, which
  ''' is why the constructor below calls the dummy constructor instead.
  ''' </summary>
  Public Class IfcFlowMeter
    Inherits IfcFlowController
    ''' <summary>
    ''' Constructor of the IfcFlowMeter, if this constructor is used, then the new entity 
    ''' is added to the respective IfcFlowMeter table. No other instantiation shall be used, if the entity 
    ''' that will hold the newly instantiated object does not exists yet, else an exception will be thrown.
    ''' </summary>
    ''' <param name="row"> The Data Cube's row that will wrap this class instance. </param>
    ''' <exception cref="Exception"> If the row does not originate from an IfcFlowMeter table. </exception>
    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Constructor of the IfcFlowMeter, if this constructor is used, then the new entity 
    ''' is added to the respective IfcFlowMeter table and a new IfcFlowMeter is instantiated in the 
    ''' Data Cube. As for every instantiation, if this constructor is used to create the object, an exception 
    ''' will be thrown if the respective entity table does not exist within the model's Data Cube.
    ''' </summary>
    ''' <param name="model">The model containing the IfcFlowMeter table.</param>
    ''' <exception cref="Exception"> If the model does not contain a IfcFlowMeter table.</exception>
    Public Sub New(ByVal model As Model)
      ' The dummy constructor skips IfcFlowController's own table binding, so only the meter table
      ' is bound, on the next lines.
      MyBase.New(True)
      Dim tableIfcFlowMeter As Table = model.Tables.Item(497748)
      Me.SetTable(tableIfcFlowMeter, False)
    End Sub

    ''' <summary>
    ''' Identifies the predefined types of a flow controller type from which the type required
    ''' may be set.
    ''' </summary>
    Public Property PredefinedType As String
      Get
        ' The getter and setter share one column key. Change both together, or reads and writes
        ' will go to different columns.
        Return Me.GetStringValue(79238)
      End Get
      Set(ByVal value As String)
        Me.SetStringValueIfChanged(79238, value)
      End Set
    End Property

  End Class

End Namespace
