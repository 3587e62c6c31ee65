Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  ''' <summary>
  ''' Derives from IfcDistributionControlElementType, not a flow element type, matching
  ''' IfcFlowInstrument's control-element base.
  ''' </summary>
  Public Class IfcFlowInstrumentType
    Inherits IfcDistributionControlElementType
    ''' <summary>
    ''' Constructor of the IfcFlowInstrumentType, if this constructor is used, then the new entity 
    ''' is added to the respective IfcFlowInstrumentType table. No other instantiation shall be used, if the entity 
    ''' that will hold the newly instantiated object does not exists yet, else an exception will be thrown.
    ''' </summary>
    ''' <param name="row"> The Data Cube's row that will wrap this class instance. </param>
    ''' <exception cref="Exception"> If the row does not originate from an IfcFlowInstrumentType table. </exception>
    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Constructor of the IfcFlowInstrumentType, if this constructor is used, then the new entity 
    ''' is added to the respective IfcFlowInstrumentType table and a new IfcFlowInstrumentType is instantiated in the 
    ''' Data Cube. As for every instantiation, if this constructor is used to create the object, an exception 
    ''' will be thrown if the respective entity table does not exist within the model's Data Cube.
    ''' </summary>
    ''' <param name="model">The model containing the IfcFlowInstrumentType table.</param>
    ''' <exception cref="Exception"> If the model does not contain a IfcFlowInstrumentType table.</exception>
    Public Sub New(ByVal model As Model)
      MyBase.New(True)
      ' Uses the dummy base constructor so that no parent table is bound before this class's own
      ' table is bound here.
      Dim tableIfcFlowInstrumentType As Table = model.Tables.Item(492508)
      Me.SetTable(tableIfcFlowInstrumentType, False)
    End Sub

    ''' <summary>
    ''' Identifies the predefined types of a control element type from which the type required
    ''' may be set.
    ''' </summary>
    Public Property PredefinedType As String
      Get
        ' This column key differs from IfcFlowInstrument's. Type and occurrence keep separate
        ' PredefinedType values. Change the getter and setter keys together.
        Return Me.GetStringValue(79152)
      End Get
      Set(ByVal value As String)
        Me.SetStringValueIfChanged(79152, value)
      End Set
    End Property

  End Class

End Namespace
