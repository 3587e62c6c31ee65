Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    '''<summary>
    ''' Mechanisms, such as locking devices, are examples of discrete accessories.
    '''heading: IfcDiscreteAccessory
    '''definition: A discrete accessory is a physic
    ''' al product that delivers service and function, but does not 
    '''bound enclose or form an intrinsic part of the building but may be used in conjunction with specific elements.
    ''' </summary>
    Public Class IfcDiscreteAccessory
        Inherits IfcElementComponent
        '''<summary>
        ''' Normal constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(row As Row)
            ' Wraps an existing row as an accessory occurrence. Its shared type data lives on
            ' IfcDiscreteAccessoryType.
            MyBase.New(row)
        End Sub

        '''<summary>
        ''' Model constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' Binds this object to the IfcDiscreteAccessory table rather than to the table of
            ' IfcElementComponent.
            Dim t As Table = model.Tables(IFC4.Ifc4EntitiesEnum.IfcDiscreteAccessory)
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
                ' The value is a plain string, such as "BRACKET", not a .NET enum. Compare it
                ' against the names above exactly as written.
                Return MyBase.GetStringValue(IFC4.Ifc4PropertiesEnum.IfcDiscreteAccessory_PredefinedType)
            End Get
            Set(value As String)
                ' Any string is accepted here, including names outside the list above.
                MyBase.SetStringValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDiscreteAccessory_PredefinedType, value)

            End Set
        End Property

    End Class
End Namespace
