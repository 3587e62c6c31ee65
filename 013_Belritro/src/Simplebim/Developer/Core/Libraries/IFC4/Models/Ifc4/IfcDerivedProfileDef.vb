Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    '''<summary>
    ''' The IfcDerivedProfileDef is a profile that is defined by its relation to a parent profile.
    '''heading: IfcDerivedProfileDef
    '''definition: The extent of the derived profile is defined by applying the transformation to the extent of its parent
    ''' profile. No modification of the type of profile is made.
    ''' Figure 83 — Examples (derived profiles)
    '''The above figure illustrates a number of examples of simple derived profiles. From top left to bottom right:
    ''' * The simple U profile is used as the parent profile. Its local coordinate system is indicated.
    ''' * The U profile has been translated upwards, and the translation is indicated in the IfcCartesianTransformOperator2D.LocalOrigin attribute.
    ''' * The U profile has been translated upwards and rotated, both transformations are combined in the IfcCartesianTransformationOperator2D.LocalOrigin
    ''' and IfcCartesianTransformationOperator2D.Axis1 attributes.
    ''' * The U profile has been scaled, the IfcCartesianTransformationOperator2D.Scale attribute defines the rate at which the profile has been
    ''' scaled.
    ''' * The Z profile has been mirrored along its base, this modification can be defined using the IfcCartesianTransformationOperator2DnonUniform.Scale2
    ''' attribute.
    ''' </summary>
    Public Class IfcDerivedProfileDef
        Inherits IfcProfileDef
        '''<summary>
        ''' Normal constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(row As Row)
            ' Wraps a row that already exists. The row's table is not checked here.
            MyBase.New(row)
        End Sub

        '''<summary>
        ''' Constructor for derived entities
        '''</summary>
        Protected Sub New(dummy As Boolean)
            ' Lets a subclass build the base chain without binding to the IfcDerivedProfileDef
            ' table. The subclass can then call SetTable for its own table, as the model
            ' constructors here do.
            MyBase.New(dummy)
        End Sub

        '''<summary>
        ''' Model constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' Binds this object to the IfcDerivedProfileDef table. A subclass that used this
            ' constructor would end up on this table rather than its own.
            Dim t As Table = model.Tables(IFC4.Ifc4EntitiesEnum.IfcDerivedProfileDef)
            MyBase.SetTable(t, False)
        End Sub

        '''<summary>
        ''' IfcProfileDef: The profile of which this profile is derived.
        '''</summary>
        Public Property ParentProfile As IfcProfileDef
            Get
                ' Returns Nothing when no row is referenced, or when the referenced row's wrapper
                ' is not an IfcProfileDef. TryCast yields Nothing in that case instead of
                ' throwing.
                Return TryCast(Factory.GetWrapper(MyBase.GetReferencedRow(IFC4.Ifc4PropertiesEnum.IfcDerivedProfileDef_ParentProfile)), IfcProfileDef)
            End Get
            Set(value As IfcProfileDef)
                ' value must not be Nothing. value.Row is read directly, so Nothing throws a
                ' NullReferenceException, and the parent reference cannot be cleared through this
                ' setter.
                MyBase.SetReferencedRow(IFC4.Ifc4PropertiesEnum.IfcDerivedProfileDef_ParentProfile, value.Row)

            End Set
        End Property

        '''<summary>
        ''' IfcCartesianTransformationOperator2D: The transformation from the parent profile to the derived profile.
        '''</summary>
        Public Property [Operator] As IfcCartesianTransformationOperator2D
            Get
                ' Returns Nothing when no operator row is referenced, or when its wrapper is not
                ' an IfcCartesianTransformationOperator2D.
                Return TryCast(Factory.GetWrapper(MyBase.GetReferencedRow(IFC4.Ifc4PropertiesEnum.IfcDerivedProfileDef_Operator)), IfcCartesianTransformationOperator2D)
            End Get
            Set(value As IfcCartesianTransformationOperator2D)
                ' value must not be Nothing. value.Row is read directly, so Nothing throws a
                ' NullReferenceException.
                MyBase.SetReferencedRow(IFC4.Ifc4PropertiesEnum.IfcDerivedProfileDef_Operator, value.Row)

            End Set
        End Property

        '''<summary>
        ''' IfcLabel: Optional label specifying the name of the derived profile.   (e.g. X1 for a I type of profile X1).
        '''</summary>
        Public Property Label As String
            Get
                Return MyBase.GetStringValue(IFC4.Ifc4PropertiesEnum.IfcDerivedProfileDef_Label)
            End Get
            Set(value As String)
                ' The label is free text. It is optional in IFC and is stored as given.
                MyBase.SetStringValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDerivedProfileDef_Label, value)

            End Set
        End Property

    End Class
End Namespace
