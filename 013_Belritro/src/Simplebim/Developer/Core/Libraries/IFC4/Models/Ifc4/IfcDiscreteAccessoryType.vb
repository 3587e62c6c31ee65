Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    '''<summary>
    ''' IfcElementComponentType defines responsibilities and demands of the corresponding occurrence of 
    '''IfcDiscreteAccessory for placing within the building.
    '''heading: IfcDiscreteAccessoryType
    '''definition: The type defines the commonly shared information for a like occurrence.
    ''' </summary>
    Public Class IfcDiscreteAccessoryType
        Inherits IfcElementComponentType
        '''<summary>
        ''' Normal constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(row As Row)
            ' Wraps an existing row as an accessory type. Occurrences of this type are
            ' IfcDiscreteAccessory rows.
            MyBase.New(row)
        End Sub

        '''<summary>
        ''' Model constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' Binds this object to the IfcDiscreteAccessoryType table rather than to the table of
            ' IfcElementComponentType.
            Dim t As Table = model.Tables(IFC4.Ifc4EntitiesEnum.IfcDiscreteAccessoryType)
            MyBase.SetTable(t, False)
        End Sub

        '''<summary>
        '''IfcDiscreteAccessoryTypeEnum: Identifies the particular subtype of an IfcDiscreteAccessory, known in a specific classification.
        ''' IfcDiscreteAccessoryTypeEnum = (
        ''' ANCHORPLATE	-	Plate to which a separate post is to be connected.
        ''' , BRACKET	-	Item that supports other elements.
        ''' , SHOE	-	Post support element.
        ''' , USERDEFINED	-	Any other type of IfcDiscreteAccessory.
        ''' , NOTDEFINED	-	Definition has not been specified.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                ' The value is a plain string, such as "SHOE", not a .NET enum. Compare it against
                ' the names above exactly as written.
                Return MyBase.GetStringValue(IFC4.Ifc4PropertiesEnum.IfcDiscreteAccessoryType_PredefinedType)
            End Get
            Set(value As String)
                ' Any string is accepted here, including names outside the list above.
                MyBase.SetStringValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDiscreteAccessoryType_PredefinedType, value)

            End Set
        End Property

    End Class
End Namespace
