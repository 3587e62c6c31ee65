' Wraps one data-cube row for a rectangular trimmed surface and exposes its basis surface, its
' four parameter bounds and its two sense flags as typed properties. Each property reads or writes
' one column of the wrapped row through helpers inherited from the base class, so the object keeps
' no values of its own. One constructor wraps an existing row. The other takes a model and binds
' the instance to the table that the model holds for this entity.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Partial Public Class IfcRectangularTrimmedSurface
	Inherits IfcBoundedSurface

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

	''' <summary>
	''' Passes True to the base constructor, then binds to whatever table model.Tables returns for
	''' ifcEntityName.
	''' </summary>
	Public Sub New(ByVal model As Model)
		MyBase.New(True)

            'do not set any special properties to the model
            Dim table As Table = model.Tables(ifcEntityName)
            SetTable(table, False)
    End Sub

	Public Property BasisSurface As IfcSurface
	  Get

		  ' Factory turns the referenced row into a wrapper. A missing wrapper or a wrapper of
		  ' another type both give Nothing here, not an exception.
		  Dim row = GetReferencedRow(ifcrectangulartrimmedsurface_basissurface)
		  Dim wrapper = Factory.GetWrapper(row)

		  If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcSurface Then
			 Return CType(wrapper, IfcSurface)
		  Else
			 Return Nothing
		  End If

	  End Get
	  Set(ByVal value As IfcSurface)
		  ' Only the row of the given surface is stored, not the wrapper, and value must not be
		  ' Nothing because its Row is read directly.
		  SetReferencedRow(ifcrectangulartrimmedsurface_basissurface, value.Row)
	  End Set
	End Property

    Public Property U1 As Nullable(Of Double)
        Get
            ' In the IFC schema, U1 and U2 bound the surface's first parameter and V1 and V2 bound
            ' the second. All four use the same double helpers and differ only in the column key.
            Return GetDoubleValue(ifcrectangulartrimmedsurface_u1)
        End Get

        Set(ByVal value As Nullable(Of Double))
            SetDoubleValueIfChanged(ifcrectangulartrimmedsurface_u1, value)
        End Set
    End Property

    Public Property V1 As Nullable(Of Double)
        Get
            Return GetDoubleValue(ifcrectangulartrimmedsurface_v1)
        End Get

        Set(ByVal value As Nullable(Of Double))
            SetDoubleValueIfChanged(ifcrectangulartrimmedsurface_v1, value)
        End Set
    End Property

    Public Property U2 As Nullable(Of Double)
        Get
            Return GetDoubleValue(ifcrectangulartrimmedsurface_u2)
        End Get

        Set(ByVal value As Nullable(Of Double))
            SetDoubleValueIfChanged(ifcrectangulartrimmedsurface_u2, value)
        End Set
    End Property

    Public Property V2 As Nullable(Of Double)
        Get
            Return GetDoubleValue(ifcrectangulartrimmedsurface_v2)
        End Get

        Set(ByVal value As Nullable(Of Double))
            SetDoubleValueIfChanged(ifcrectangulartrimmedsurface_v2, value)
        End Set
    End Property

    Public Property Usense As Nullable(Of Boolean)
        Get
            ' Usense and Vsense use the boolean helpers. In IFC they state whether the trimmed
            ' surface runs in the same direction as the basis surface along u and along v.
            Return GetBooleanValue(ifcrectangulartrimmedsurface_usense)
        End Get

        Set(ByVal value As Nullable(Of Boolean))
            SetBooleanValueIfChanged(ifcrectangulartrimmedsurface_usense, value)
        End Set
    End Property

    Public Property Vsense As Nullable(Of Boolean)
        Get
            Return GetBooleanValue(ifcrectangulartrimmedsurface_vsense)
        End Get

        Set(ByVal value As Nullable(Of Boolean))
            SetBooleanValueIfChanged(ifcrectangulartrimmedsurface_vsense, value)
        End Set
    End Property

End Class
End Namespace
