Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Abstract base for the static load types. It is built only through subclasses, either from a row
''' or through the Boolean overload that their model constructors chain to.
''' </summary>
Public MustInherit Class IfcStructuralLoadStatic
    Inherits IfcStructuralLoad
    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadStatic class.
    ''' </summary>
    ''' <param name="row">Datacube row associated with the newly created instance.</param>
    Protected Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Subclass model constructors call MyBase.New(True) and then bind their own table. Removing
    ''' this overload stops those calls from compiling.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
End Class

''' <summary>
''' There is no Boolean constructor here, so a subclass could not chain to this class the way
''' Distortion and Warping chain to their parents.
''' </summary>
Public Class IfcStructuralLoadLinearForce
    Inherits IfcStructuralLoadStatic

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadLinearForce class.
    ''' </summary>
    ''' <param name="row">Datacube row associated with the newly created instance.</param>
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadLinearForce class.
    ''' </summary>
    ''' <param name="model">Datacube model to which the newly created instance of the IfcStructuralLoadLinearForce class belongs.</param>
    Public Sub New(model As DataCube.DataModel.Model)
        ' The base constructor runs first, and the table is set only after it returns. Keep this
        ' order.
        MyBase.New(True)

        ' The table name must match the class name exactly, or the lookup no longer finds this
        ' type's table.
        Dim tmpTable As DataCube.DataModel.Table = model.Tables.Item("IfcStructuralLoadLinearForce")
        SetTable(tmpTable, False)

    End Sub

    ''' <summary>
    ''' Each component is nullable and can be absent on its own. Arithmetic on a missing one gives
    ''' Nothing, not zero.
    ''' </summary>
    Public Property LinearForceX As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property LinearForceY As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property LinearForceZ As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property LinearMomentX As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property LinearMomentY As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property LinearMomentZ As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property
End Class

Public Class IfcStructuralLoadPlanarForce
    Inherits IfcStructuralLoadStatic

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadPlanarForce class.
    ''' </summary>
    ''' <param name="row">Datacube row associated with the newly created instance.</param>
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadPlanarForce class.
    ''' </summary>
    ''' <param name="model">Datacube model to which the newly created instance of the IfcStructuralLoadPlanarForce class belongs.</param>
    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)

        Dim tmpTable As DataCube.DataModel.Table = model.Tables.Item("IfcStructuralLoadPlanarForce")
        SetTable(tmpTable, False)

    End Sub

    Public Property PlanarForceX As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property PlanarForceY As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property PlanarForceZ As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property
End Class

''' <summary>
''' This class declares no attributes of its own. It binds its own table and is the parent of the
''' distortion load.
''' </summary>
Public Class IfcStructuralLoadSingleDisplacement
    Inherits IfcStructuralLoadStatic

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadSingleDisplacement class.
    ''' </summary>
    ''' <param name="row">Datacube row associated with the newly created instance.</param>
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' IfcStructuralLoadSingleDisplacementDistortion calls MyBase.New(True) from its model
    ''' constructor. Without this overload that call does not compile.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadSingleDisplacement class.
    ''' </summary>
    ''' <param name="model">Datacube model to which the newly created instance of the IfcStructuralLoadSingleDisplacement class belongs.</param>
    Public Sub New(model As DataCube.DataModel.Model)
        ' This path binds the IfcStructuralLoadSingleDisplacement table. A distortion instance
        ' never reaches this constructor, so it never binds the parent table.
        MyBase.New(True)

        Dim tmpTable As DataCube.DataModel.Table = model.Tables.Item("IfcStructuralLoadSingleDisplacement")
        SetTable(tmpTable, False)

    End Sub
End Class

Public Class IfcStructuralLoadSingleDisplacementDistortion
    Inherits IfcStructuralLoadSingleDisplacement

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadSingleDisplacementDistortion class.
    ''' </summary>
    ''' <param name="row">Datacube row associated with the newly created instance.</param>
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadSingleDisplacementDistortion class.
    ''' </summary>
    ''' <param name="model">Datacube model to which the newly created instance of the IfcStructuralLoadSingleDisplacementDistortion class belongs.</param>
    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)

        ' The subclass sets its own table here, because the Boolean base constructor it chained
        ' through does no table lookup.
        Dim tmpTable As DataCube.DataModel.Table = model.Tables.Item("IfcStructuralLoadSingleDisplacementDistortion")
        SetTable(tmpTable, False)

    End Sub

    ''' <summary>
    ''' This is the only attribute the subclass adds. The inherited parent declares none in this
    ''' file.
    ''' </summary>
    Public Property Distortion As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property
End Class

Public Class IfcStructuralLoadSingleForce
    Inherits IfcStructuralLoadStatic

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadSingleForce class.
    ''' </summary>
    ''' <param name="row">Datacube row associated with the newly created instance.</param>
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' IfcStructuralLoadSingleForceWarping calls MyBase.New(True) from its model constructor.
    ''' Without this overload that call does not compile, and chaining to the model constructor
    ''' instead would bind the parent's table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadSingleForce class.
    ''' </summary>
    ''' <param name="model">Datacube model to which the newly created instance of the IfcStructuralLoadSingleForce class belongs.</param>
    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)

        Dim tmpTable As DataCube.DataModel.Table = model.Tables.Item("IfcStructuralLoadSingleForce")
        SetTable(tmpTable, False)

    End Sub

    ''' <summary>
    ''' Forces and moments are separate nullable values. A row can hold any subset of the six.
    ''' </summary>
    Public Property ForceX As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property ForceY As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property ForceZ As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property MomentX As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property MomentY As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property MomentZ As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property
End Class

Public Class IfcStructuralLoadSingleForceWarping
    Inherits IfcStructuralLoadSingleForce

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadSingleForceWarping class.
    ''' </summary>
    ''' <param name="row">Datacube row associated with the newly created instance.</param>
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadSingleForceWarping class.
    ''' </summary>
    ''' <param name="model">Datacube model to which the newly created instance of the IfcStructuralLoadSingleForceWarping class belongs.</param>
    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)

        ' This binds the warping table, not the single force table, even though all six force and
        ' moment properties are inherited.
        Dim tmpTable As DataCube.DataModel.Table = model.Tables.Item("IfcStructuralLoadSingleForceWarping")
        SetTable(tmpTable, False)

    End Sub

    ''' <summary>
    ''' WarpingMoment is the only attribute added on top of the inherited forces and moments.
    ''' </summary>
    Public Property WarpingMoment As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property
End Class

''' <summary>
''' This class has no properties of its own in this file. Construction only binds the
''' IfcStructuralLoadTemperature table.
''' </summary>
Public Class IfcStructuralLoadTemperature
    Inherits IfcStructuralLoadStatic

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadTemperature class.
    ''' </summary>
    ''' <param name="row">Datacube row associated with the newly created instance.</param>
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadTemperature class.
    ''' </summary>
    ''' <param name="model">Datacube model to which the newly created instance of the IfcStructuralLoadTemperature class belongs.</param>
    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)

        ' The literal name must track the class name. A mismatch breaks the lookup.
        Dim tmpTable As DataCube.DataModel.Table = model.Tables.Item("IfcStructuralLoadTemperature")
        SetTable(tmpTable, False)

    End Sub
End Class
End Namespace
