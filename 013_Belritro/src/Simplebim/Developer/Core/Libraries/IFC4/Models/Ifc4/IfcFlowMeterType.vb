Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
  ''' <summary>
  ''' The element to create instances of flow meter that measure the amount of media moving
  ''' through a flow system.
  ''' </summary>
  ''' <remarks>
  ''' ((IfcRelDefinesByType.RelatingType) INSTANCE OF (IfcFlowMeterType))
  ''' </remarks>
  Public Class IfcFlowMeterType
    Inherits IfcFlowControllerType
    ''' <summary>
    ''' Constructor of the IfcFlowMeterType, if this constructor is used, then the new entity 
    ''' is added to the respective IfcFlowMeterType table. No other instantiation shall be used, if the entity 
    ''' that will hold the newly instantiated object does not exists yet, else an exception will be thrown.
    ''' </summary>
    ''' <param name="row"> The Data Cube's row that will wrap this class instance. </param>
    ''' <exception cref="Exception"> If the row does not originate from an IfcFlowMeterType table. </exception>
    Public Sub New(ByVal row As Row)
      ' The row passes through IfcFlowControllerType's protected row constructor unchanged.
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Constructor of the IfcFlowMeterType, if this constructor is used, then the new entity 
    ''' is added to the respective IfcFlowMeterType table and a new IfcFlowMeterType is instantiated in the 
    ''' Data Cube. As for every instantiation, if this constructor is used to create the object, an exception 
    ''' will be thrown if the respective entity table does not exist within the model's Data Cube.
    ''' </summary>
    ''' <param name="model">The model containing the IfcFlowMeterType table.</param>
    ''' <exception cref="Exception"> If the model does not contain a IfcFlowMeterType table.</exception>
    Public Sub New(ByVal model As Model)
      ' The dummy constructor goes through IfcFlowControllerType, which is abstract and binds no
      ' table. This class's own table is the only one bound, on the next lines.
      MyBase.New(True)
      Dim tableIfcFlowMeterType As Table = model.Tables.Item(497786)
      Me.SetTable(tableIfcFlowMeterType, False)
    End Sub

    ''' <summary>
    ''' Identifies the predefined types of a flow controller type from which the type required
    ''' may be set.
    ''' </summary>
    Public Property PredefinedType As String
      Get
        ' This column key differs from IfcFlowMeter's, so type and occurrence keep separate
        ' PredefinedType values. Change the getter and setter keys together.
        Return Me.GetStringValue(79306)
      End Get
      Set(ByVal value As String)
        Me.SetStringValueIfChanged(79306, value)
      End Set
    End Property

  End Class

End Namespace
