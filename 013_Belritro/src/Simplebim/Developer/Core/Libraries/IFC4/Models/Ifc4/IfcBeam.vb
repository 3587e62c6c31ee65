' Wraps beam occurrences, standard-case beams and beam types as DataCube rows, and each class
' picks its own table by a fixed key when it is built from a model. The predefined type is held as
' a plain string under an attribute key that differs between IfcBeam and IfcBeamType.
' IfcBeamStandardCase inherits the IfcBeam property.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcBeam
        Inherits IfcBuildingElement

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Lets derived classes such as IfcBeamStandardCase pass True up the chain without running
        ''' the model constructor below, so only the derived class's table is bound.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(487704)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
        Public Property PredefinedType As String
            Get
                Return GetStringValue(71014)
            End Get
            Set(value As String)
                SetStringValueIfChanged(71014, value)
            End Set
        End Property
#End Region

#Region "Functions"
#End Region

    End Class

    Public Class IfcBeamStandardCase
        Inherits IfcBeam

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            ' Goes through the protected Boolean constructor of IfcBeam rather than its model
            ' constructor, so table 487704 is not bound before 487732.
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(487732)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
#End Region

#Region "Functions"
#End Region

    End Class

    Public Class IfcBeamType
        Inherits IfcBuildingElementType

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(487784)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
        Public Property PredefinedType As String
            Get
                Return GetStringValue(71072)
            End Get
            Set(value As String)
                SetStringValueIfChanged(71072, value)
            End Set
        End Property
#End Region

#Region "Functions"
#End Region

    End Class
End Namespace
