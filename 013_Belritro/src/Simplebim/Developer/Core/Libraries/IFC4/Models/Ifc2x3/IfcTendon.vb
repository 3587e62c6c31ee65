' Wraps an "Ifc2x3::IfcTendon" row as a reinforcing element with a string type code and three
' numeric attributes. The Double? properties pass nullable values to and from the base class
' helpers, so a Nothing given to a setter reaches the helper as Nothing, with no conversion at
' this level. Construction either adopts an existing row or binds to the model table of that name.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcTendon
    Inherits IfcReinforcingElement


#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataModel.Model)
        ' In VB, MyBase.New must be the first statement of a constructor, so the base object
        ' exists before SetTable binds it to the looked-up table.
        MyBase.New(True)
        Const NAME As String = "Ifc2x3::IfcTendon"
        Dim tv As DataModel.Table = model.Tables(NAME)
        SetTable(tv, False)
    End Sub

#End Region 'Constructors


#Region "Values"

    ''' <inheritdoc cref="IfcTendon"/>
    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set
            SetStringValueIfChanged("PredefinedType", Value)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTendon"/>
    Public Property TensionForce As Double?
        Get
            Return GetDoubleValue("TensionForce")
        End Get
        Set
            SetDoubleValueIfChanged("TensionForce", Value)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTendon"/>
    Public Property PreStress As Double?
        Get
            Return GetDoubleValue("PreStress")
        End Get
        Set
            SetDoubleValueIfChanged("PreStress", Value)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTendon"/>
    Public Property FrictionCoefficient As Double?
        Get
            Return GetDoubleValue("FrictionCoefficient")
        End Get
        Set
            SetDoubleValueIfChanged("FrictionCoefficient", Value)
        End Set
    End Property

#End Region 'Values

End Class
End Namespace
