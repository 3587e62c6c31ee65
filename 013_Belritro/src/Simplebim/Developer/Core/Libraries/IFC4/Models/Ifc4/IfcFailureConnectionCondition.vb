' Wraps one data-cube row as a connection condition with six nullable double attributes: tension
' and compression failure values along X, Y and Z. A wrapper is made in one of two ways. It can
' adopt an existing row through the row constructor. It can also be built for a model, where the
' base is created with True and then bound to this type's table in that model. Each getter and
' setter reads or writes one column, keyed by a DcConstants entry, through accessors inherited
' from the base class.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Logging
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC
Imports Belritro.Simplebim.Developer.Core.Libraries

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcFailureConnectionCondition
        Inherits IfcStructuralConnectionCondition
#Region " Constructors "
        ''' <summary>
        ''' Adopts an existing row, so every attribute below reads and writes that row's columns.
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' The base has to be built before the table lookup below, because the language
            ' requires the base constructor call to come first.
            MyBase.New(True)
            ' The table is picked by this class's own DcConstants key, so the shared base
            ' constructor still leads to a table specific to this type.
            Dim sourceTable As Table = model.Tables(DcConstants.IfcFailureConnectionCondition)
            SetTable(sourceTable, False)
        End Sub
#End Region

#Region " Attributes " ' Begin of Objects Attributes



        ''' <summary>
        ''' The getter returns Nullable(Of Double), so callers must handle a result of Nothing as
        ''' well as a number.
        ''' </summary>
        Property TensionFailureX() As Nullable(Of Double)
            Get
                Return GetDoubleValue(DcConstants.IfcFailureConnectionCondition_TensionFailureX)
            End Get
            Set(ByVal value As Nullable(Of Double))
                ' The value goes to the IfChanged setter with this column's key. The other five
                ' failure properties follow the same pattern, each with its own key.
                SetDoubleValueIfChanged(DcConstants.IfcFailureConnectionCondition_TensionFailureX, value)
            End Set
        End Property

        Property TensionFailureY() As Nullable(Of Double)
            Get
                Return GetDoubleValue(DcConstants.IfcFailureConnectionCondition_TensionFailureY)
            End Get
            Set(ByVal value As Nullable(Of Double))
                SetDoubleValueIfChanged(DcConstants.IfcFailureConnectionCondition_TensionFailureY, value)
            End Set
        End Property

        Property TensionFailureZ() As Nullable(Of Double)
            Get
                Return GetDoubleValue(DcConstants.IfcFailureConnectionCondition_TensionFailureZ)
            End Get
            Set(ByVal value As Nullable(Of Double))
                SetDoubleValueIfChanged(DcConstants.IfcFailureConnectionCondition_TensionFailureZ, value)
            End Set
        End Property

        Property CompressionFailureX() As Nullable(Of Double)
            Get
                Return GetDoubleValue(DcConstants.IfcFailureConnectionCondition_CompressionFailureX)
            End Get
            Set(ByVal value As Nullable(Of Double))
                SetDoubleValueIfChanged(DcConstants.IfcFailureConnectionCondition_CompressionFailureX, value)
            End Set
        End Property

        Property CompressionFailureY() As Nullable(Of Double)
            Get
                Return GetDoubleValue(DcConstants.IfcFailureConnectionCondition_CompressionFailureY)
            End Get
            Set(ByVal value As Nullable(Of Double))
                SetDoubleValueIfChanged(DcConstants.IfcFailureConnectionCondition_CompressionFailureY, value)
            End Set
        End Property

        Property CompressionFailureZ() As Nullable(Of Double)
            Get
                Return GetDoubleValue(DcConstants.IfcFailureConnectionCondition_CompressionFailureZ)
            End Get
            Set(ByVal value As Nullable(Of Double))
                SetDoubleValueIfChanged(DcConstants.IfcFailureConnectionCondition_CompressionFailureZ, value)
            End Set
        End Property

#End Region '' End of Objects Attributes

    End Class

End Namespace
