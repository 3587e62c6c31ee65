Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
  ''' <summary>
  ''' A type declaration for product occurrences of type IfcFireSuppressionTerminal, which has the 
  ''' element to represent a terminal inside a fire protection system.
  ''' </summary>
  Public Class IfcFireSuppressionTerminalType
    Inherits IfcFlowTerminalType
    ''' <summary>
    ''' Constructor of the IfcFireSuppressionTerminalType, if this constructor is used, then the new entity 
    ''' is added to the respective IfcFireSuppressionTerminalType table. No other instantiation shall be used, if the entity 
    ''' that will hold the newly instantiated object does not exists yet, else an exception will be thrown.
    ''' </summary>
    ''' <param name="row"> The Data Cube's row that will wrap this class instance. </param>
    ''' <exception cref="Exception"> If the row does not originate from an IfcFireSuppressionTerminalType table. </exception>
    Public Sub New(ByVal row As Row)
      ' The base chain passes the row up unchanged.
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Constructor of the IfcFireSuppressionTerminalType, if this constructor is used, then the new entity 
    ''' is added to the respective IfcFireSuppressionTerminalType table and a new IfcFireSuppressionTerminalType is instantiated in the 
    ''' Data Cube. As for every instantiation, if this constructor is used to create the object, an exception 
    ''' will be thrown if the respective entity table does not exist within the model's Data Cube.
    ''' </summary>
    ''' <param name="model">The model containing the IfcFireSuppressionTerminalType table.</param>
    ''' <exception cref="Exception"> If the model does not contain a IfcFireSuppressionTerminalType table.</exception>
    Public Sub New(ByVal model As Model)
      ' Uses the dummy constructor, not a model constructor up the chain. A model constructor
      ' could bind a parent table, and this class must bind only its own table, on the next lines.
      MyBase.New(True)
      Dim tableIfcFireSuppressionTerminalType As Table = model.Tables.Item(498974)
      Me.SetTable(tableIfcFireSuppressionTerminalType, False)
    End Sub

    ''' <summary>
    ''' Identifies the predefined types of a fire suppression terminal type from which the type required
    ''' may be set.
    ''' </summary>
    Public Property PredefinedType As String
      Get
        ' This column key differs from the one IfcFireSuppressionTerminal uses. Setting the type's
        ' value never changes an occurrence's value, and the reverse holds too.
        Return Me.GetStringValue(78970)
      End Get
      Set(ByVal value As String)
        ' Keep this key identical to the getter's, or reads and writes will go to different
        ' columns.
        Me.SetStringValueIfChanged(78970, value)
      End Set
    End Property

  End Class

End Namespace
