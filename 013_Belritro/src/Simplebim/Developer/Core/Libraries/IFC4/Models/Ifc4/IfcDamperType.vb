Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    '''<summary>
    '''IfcDamperType pre defines a set of responsibilities and demands of the corresponding occurrence of IfcDamper, 
    '''which controls the flow of air through ductwork when used in HVAC.
    '''heading: IfcDamperType
    '''definition: The type defines the commonly shared information for  like occurrences.
    ''' </summary>
    Public Class IfcDamperType
        Inherits IfcFlowControllerType
        '''<summary>
        ''' Normal constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(row As Row)
            ' Wraps an existing row as a damper type. Occurrences of this type are IfcDamper rows,
            ' which carry their own PredefinedType.
            MyBase.New(row)
        End Sub

        '''<summary>
        ''' Model constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' Binds this object to the IfcDamperType table rather than to the table of
            ' IfcFlowControllerType. The base constructor must run first, as VB requires.
            Dim t As Table = model.Tables(IFC4.Ifc4EntitiesEnum.IfcDamperType)
            MyBase.SetTable(t, False)
        End Sub

        '''<summary>
        '''IfcDamperTypeEnum:
        ''' IfcDamperTypeEnum = (
        ''' BALANCINGDAMPER	-	Damper whose plates are positioned to obtain a predefined resistance to air flow, and remain at a set position, after balancing
        ''' , BACKDRAFTDAMPER	-	Damper that consists of one or more plates or flaps, which open to allow airflow in one direction, but which close automatically when the airflow reverses.
        ''' , FIREDAMPER	-	Damper that remains open under normal temperatures, but which closes automatically when the temperature exceeds a predefined limit or when a signal is received from a fire alarm system.
        ''' , GRAVITYDAMPER	-	Damper consisting of multiple plates linked together, set at an angle, so air passes through freely, but closes when the air reverses (NOTE Also known as Counter Flow Neutralizer Damper).
        ''' , GRAVITYRELIEFDAMPER	-	Type of damper installed in ventilating fan of stair tower pressurization systems, also used to relieve air pressure difference across large door assemblies.
        ''' , RELIEFDAMPER	-	Damper used in pressurization systems, which can be opened in a controlled way to alleviate over pressurization of the building and can close for basic pressure retention.
        ''' , SMOKEDAMPER	-	Damper that remains open under normal temperatures, but which closes automatically when a signal is received from a smoke detecting system.
        ''' , FIRESMOKEDAMPER	-	Damper that is a combination of a fire and smoke damper, and which closes automatically when a smoke or fire alarm system is activated.
        ''' , CONTROLDAMPER	-	Damper that is used to control and monitor ventilation flows, volumes and temperatures.
        ''' , GUILLOTINEDAMPER	-	A blade is drawn across the duct like a knife.
        ''' , USERDEFINED	-	Any other type of IfcDamper.
        ''' , NOTDEFINED	-	Definition has not been specified.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                ' The result is a plain string, not a .NET enum. The list above includes
                ' USERDEFINED and NOTDEFINED, so callers should expect those two names as well as
                ' the specific damper kinds.
                Return MyBase.GetStringValue(IFC4.Ifc4PropertiesEnum.IfcDamperType_PredefinedType)
            End Get
            Set(value As String)
                ' Any string is accepted, including names not in the list above. Check the value
                ' against the list before writing if the model is to stay valid IFC.
                MyBase.SetStringValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDamperType_PredefinedType, value)

            End Set
        End Property

    End Class
End Namespace
