Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  ''' <summary>
  ''' Occurrence wrapper. Its PredefinedType uses its own column key, separate from the one on
  ''' IfcFireSuppressionTerminalType, so the two values are stored independently.
  ''' </summary>
  Public Class IfcFireSuppressionTerminal
    Inherits IfcFlowTerminal
    ''' <summary>
    ''' Constructor of the IfcFireSuppressionTerminal, if this constructor is used, then the new entity 
    ''' is added to the respective IfcFireSuppressionTerminal table. No other instantiation shall be used, if the entity 
    ''' that will hold the newly instantiated object does not exists yet, else an exception will be thrown.
    ''' </summary>
    ''' <param name="row"> The Data Cube's row that will wrap this class instance. </param>
    ''' <exception cref="Exception"> If the row does not originate from an IfcFireSuppressionTerminal table. </exception>
    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Constructor of the IfcFireSuppressionTerminal, if this constructor is used, then the new entity 
    ''' is added to the respective IfcFireSuppressionTerminal table and a new IfcFireSuppressionTerminal is instantiated in the 
    ''' Data Cube. As for every instantiation, if this constructor is used to create the object, an exception 
    ''' will be thrown if the respective entity table does not exist within the model's Data Cube.
    ''' </summary>
    ''' <param name="model">The model containing the IfcFireSuppressionTerminal table.</param>
    ''' <exception cref="Exception"> If the model does not contain a IfcFireSuppressionTerminal table.</exception>
    Public Sub New(ByVal model As Model)
      ' Uses the dummy constructor, not the IfcFlowTerminal model constructor. That one would
      ' first bind the IfcFlowTerminal table, and this class must end up bound to its own table.
      MyBase.New(True)
      Dim tableIfcFireSuppressionTerminal As Table = model.Tables.Item(498908)
      Me.SetTable(tableIfcFireSuppressionTerminal, False)
    End Sub

    ''' <summary>
    ''' The getter and setter share one column key. Change both together, or reads and writes will
    ''' go to different columns.
    ''' </summary>
    Public Property PredefinedType As String
      Get
        Return Me.GetStringValue(78874)
      End Get
      Set(ByVal value As String)
        Me.SetStringValueIfChanged(78874, value)
      End Set
    End Property

  End Class

End Namespace
