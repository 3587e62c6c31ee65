' Wraps one row of a data model as an IFC4 map conversion and exposes its six numeric attributes
' as nullable doubles, each read and written by attribute name through the base class. A wrapper
' either adopts an existing row or, when given a model, is attached to that model's
' IfcMapConversions table. The class declares no fields, so every property read and write goes
' straight to the underlying row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcMapConversion
        Inherits IfcCoordinateOperation

#Region " Constructors "
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Passing True only selects the base constructor overload that takes no row. The table is
        ''' attached afterwards with SetTable, so the new wrapper belongs to the given model's
        ''' IfcMapConversions table.
        ''' </summary>
        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcMapConversions"), False)
        End Sub
#End Region


#Region " Attributes "
        ''' <summary>
        ''' Eastings, Northings and OrthogonalHeight use the measure accessors, while the two axis
        ''' values and Scale use the plain double accessors. Keep each property on the same pair for
        ''' its get and set so that reads and writes stay consistent.
        ''' </summary>
        Public Property Eastings() As Double?
            Get
                Return Me.GetMeasureValue("Eastings")
            End Get
            Set(ByVal value As Double?)
                ' The nullable value is passed to the base setter as it is, so assigning Nothing
                ' is not rejected here.
                Me.SetMeasureValueIfChanged("Eastings", value)
            End Set
        End Property

        Public Property Northings() As Double?
            Get
                Return Me.GetMeasureValue("Northings")
            End Get
            Set(ByVal value As Double?)
                Me.SetMeasureValueIfChanged("Northings", value)
            End Set
        End Property

        Public Property OrthogonalHeight() As Double?
            Get
                Return Me.GetMeasureValue("OrthogonalHeight")
            End Get
            Set(ByVal value As Double?)
                Me.SetMeasureValueIfChanged("OrthogonalHeight", value)
            End Set
        End Property

        Public Property XAxisAbscissa() As Double?
            Get
                Return Me.GetDoubleValue("XAxisAbscissa")
            End Get
            Set(ByVal value As Double?)
                Me.SetDoubleValueIfChanged("XAxisAbscissa", value)
            End Set
        End Property

        Public Property XAxisOrdinate() As Double?
            Get
                Return Me.GetDoubleValue("XAxisOrdinate")
            End Get
            Set(ByVal value As Double?)
                Me.SetDoubleValueIfChanged("XAxisOrdinate", value)
            End Set
        End Property

        Public Property Scale() As Double?
            Get
                Return Me.GetDoubleValue("Scale")
            End Get
            Set(ByVal value As Double?)
                Me.SetDoubleValueIfChanged("Scale", value)
            End Set
        End Property

#End Region


    End Class
End Namespace
