Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    '''<summary>
    ''' IfcDistributionChanberElementType defines responsibilities and demands of the corresponding occurrence of 
    '''IfcDistributionChamberElement for placing within the building.
    '''heading: IfcDistributionChamberElementType
    '''definition: The type defines the commonly shared information for a like occurrence.
    ''' </summary>
    Public Class IfcDistributionChamberElementType
        Inherits IfcDistributionFlowElementType
        '''<summary>
        ''' Normal constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(row As Row)
            ' Wraps an existing row as a chamber type. Occurrences of this type are
            ' IfcDistributionChamberElement rows, which carry their own PredefinedType.
            MyBase.New(row)
        End Sub

        '''<summary>
        ''' Model constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' Binds this object to the IfcDistributionChamberElementType table rather than to the
            ' table of IfcDistributionFlowElementType. The base constructor must run first.
            Dim t As Table = model.Tables(IFC4.Ifc4EntitiesEnum.IfcDistributionChamberElementType)
            MyBase.SetTable(t, False)
        End Sub

        '''<summary>
        '''IfcDistributionChamberElementTypeEnum: Identifies the type of distribution chamber.
        ''' IfcDistributionChamberElementTypeEnum = (
        ''' FORMEDDUCT	-	Cast in place chamber constructed as part of the cast concrete work.  Typical shapes are tee, cross, and elbow.
        ''' , INSPECTIONCHAMBER	-	Man-entry or entry for ingress and egress of an object or person and air-monitoring device to allow entry into a chamber or interior space for visual inspection and maintenance and to provide access for preventive maintenance activities.
        ''' , INSPECTIONPIT	-	Confined, below grade work area that is used to access, assemble, maintain, inspect, or service something too large for an access opening. Large enough for people to access and walk around in .
        ''' , MANHOLE	-	Man-entry type, usually in the street, for access by workers to a lower chamber into which the drain or sewage line empties.
        ''' , METERCHAMBER	-	Control chamber for a device that measures the amount of a substance, product, or resource used or passing through the chamber.
        ''' , SUMP	-	Tank or pit that receives waste liquid and stores it temporarily until it can be lifted or transported to a higher line by other means.
        ''' , TRENCH	-	Shallow, below grade work area that is used to access, assemble, maintain, inspect, or service distribution elements.
        ''' , THERMALNODE	-	Specific connection point of thermal loads to create a perfectly mixed air node acting as a branch point in the thermal network model.  It is defined as a stationary component where the volumes and relative proportions of the outlet ports are equal to the sum and ratio of the inlet ports.
        ''' , USERDEFINED	-	Any other type of IfcDistributionChamberElement.
        ''' , NOTDEFINED	-	Definition has not been specified.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                ' The value is a plain string, such as "SUMP", not a .NET enum. Compare it against
                ' the names listed above exactly as written.
                Return MyBase.GetStringValue(IFC4.Ifc4PropertiesEnum.IfcDistributionChamberElementType_PredefinedType)
            End Get
            Set(value As String)
                ' Any string is accepted, including names not in the list above. Check the value
                ' against the list before writing if the model is to stay valid IFC.
                MyBase.SetStringValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDistributionChamberElementType_PredefinedType, value)

            End Set
        End Property

    End Class
End Namespace
