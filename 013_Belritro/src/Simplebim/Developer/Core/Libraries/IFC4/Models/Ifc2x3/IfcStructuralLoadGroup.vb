Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcStructuralLoadGroup
    Inherits IfcGroup

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadGroup class.
    ''' </summary>
    ''' <param name="row">Datacube row associated with the newly created instance.</param>
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    '''     Creates a new instance of the IfcStructuralLoadGroup class.
    ''' </summary>
    ''' <param name="model">Datacube model to which the newly created instance of the IfcStructuralLoadGroup class belongs.</param>
    Public Sub New(model As DataCube.DataModel.Model)
        ' The base constructor finishes before any table is attached, so SetTable must stay after
        ' it.
        MyBase.New(True)

        ' The lookup uses the literal class name, so renaming the class without this string breaks
        ' it.
        Dim tmpTable As DataCube.DataModel.Table = model.Tables.Item("IfcStructuralLoadGroup")
        SetTable(tmpTable, False)

    End Sub

    Public Property PredefinedType As String
        Get
            Return GetStringValue("")
        End Get
        Set(value As String)
            SetStringValueIfChanged("", value)
        End Set
    End Property

    Public Property ActionType As String
        Get
            Return GetStringValue("")
        End Get
        Set(value As String)
            SetStringValueIfChanged("", value)
        End Set
    End Property

    Public Property ActionSource As String
        Get
            Return GetStringValue("")
        End Get
        Set(value As String)
            SetStringValueIfChanged("", value)
        End Set
    End Property

    ''' <summary>
    ''' Nullable, so arithmetic on it in Visual Basic gives Nothing when it holds no value; check
    ''' HasValue first.
    ''' </summary>
    Public Property Coefficient As Double?
        Get
            Return GetDoubleValue("")
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged("", value)
        End Set
    End Property

    Public Property Purpose As String
        Get
            Return GetStringValue("")
        End Get
        Set(value As String)
            SetStringValueIfChanged("", value)
        End Set
    End Property
End Class

End Namespace
