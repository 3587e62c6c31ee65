' Wraps a row as an RGB colour, adding three nullable numeric components to the inherited Name.
' Red, Green and Blue sit in attributes 20, 21 and 22, and each is read and written independently
' through the base's double accessors. The model constructor passes through
' IfcColourSpecification's Boolean constructor and then attaches the wrapper to table 46.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcColourRgb
Inherits IfcColourSpecification

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IFCCOLOURRGB: SUBTYPE OF (IFCCOLOURSPECIFICATION);
#End Region
#Region "ATTRIBUTE DEFINITIONS"
    '# Red                  : IfcNormalisedRatioMeasure
    '# Green                : IfcNormalisedRatioMeasure
    '# Blue                 : IfcNormalisedRatioMeasure
#End Region
#End Region

#Region "Constructors for Creating"
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim table = model.Tables(46)
        SetTable(table, False)
    End Sub
#End Region

#Region "Row attributes"

#Region "IfcAttribute"
    ''' <summary>
    ''' Values are passed through exactly as given, with no scaling or clamping in this class; being
    ''' Double?, a component can also be read or written as Nothing.
    ''' </summary>
    Public Property Red() As Double?
        Get
            Return GetDoubleValue(20)
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged(20, value)
        End Set
    End Property

    Public Property Green() As Double?
        Get
            Return GetDoubleValue(21)
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged(21, value)
        End Set
    End Property

    Public Property Blue() As Double?
        Get
            Return GetDoubleValue(22)
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged(22, value)
        End Set
    End Property
#End Region

#End Region

End Class
End Namespace
