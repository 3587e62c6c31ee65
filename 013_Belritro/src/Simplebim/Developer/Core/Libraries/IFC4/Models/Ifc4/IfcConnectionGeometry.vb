' Wraps rows of the IFC4 connection-geometry entities in the DataCube data model as typed objects.
' There are four classes: a point connection, a point connection with X, Y and Z offsets, a
' surface connection and a volume connection. Each class can wrap an existing Row or, given a
' Model, bind itself to the table named after its entity. Reference properties store the
' referenced object's Row by column name and turn a stored row back into a wrapper through
' Factory.GetWrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

        ''' <summary>
        ''' Extends the point connection, so an instance carries the two point references inherited
        ''' from IfcConnectionPointGeometry plus three nullable offset measures.
        ''' </summary>
        Public Class IfcConnectionPointEccentricity
            Inherits IfcConnectionPointGeometry

            ''' <summary>
            ''' Wraps a row that already exists; the row supplies both the table and the values.
            ''' </summary>
            Public Sub New(ByVal row As Row)
                MyBase.New(row)
            End Sub

            Public Sub New(ByVal model As DataCube.DataModel.Model)
                ' Goes through the Boolean constructor chain rather than
                ' IfcConnectionPointGeometry's model constructor, which would look up the
                ' IfcConnectionPointGeometry table instead of this one.
                MyBase.New(True)
                ' The key must match the entity name exactly; a new instance is bound to the
                ' eccentricity table, not to its base class's table.
                Dim t As DataCube.DataModel.Table =  model.Tables ("IfcConnectionPointEccentricity")
                SetTable(t, False)
            End Sub

            ''' <summary>
            ''' The type is Nullable(Of Double), so callers must handle a result with no value
            ''' separately from an offset of 0.0.
            ''' </summary>
            Public Property EccentricityInX As System.Nullable(Of Double)
                Get
                    Return GetMeasureValue("EccentricityInX")
                End Get
                Set(ByVal value As System.Nullable(Of Double))
                    SetMeasureValueIfChanged("EccentricityInX", value)
                End Set
            End Property

            Public Property EccentricityInY As System.Nullable(Of Double)
                Get
                    Return GetMeasureValue("EccentricityInY")
                End Get
                Set(ByVal value As System.Nullable(Of Double))
                    SetMeasureValueIfChanged("EccentricityInY", value)
                End Set
            End Property

            ''' <summary>
            ''' Each offset uses its own column name, so setting one axis leaves the other two as
            ''' stored.
            ''' </summary>
            Public Property EccentricityInZ As System.Nullable(Of Double)
                Get
                    Return GetMeasureValue("EccentricityInZ")
                End Get
                Set(ByVal value As System.Nullable(Of Double))
                    SetMeasureValueIfChanged("EccentricityInZ", value)
                End Set
            End Property

        End Class

        Public Class IfcConnectionPointGeometry
            Inherits IfcConnectionGeometry

            Public Sub New(ByVal row As Row)
                MyBase.New(row)
            End Sub

            ''' <summary>
            ''' Protected, so only subclasses call it; the flag is forwarded unchanged to
            ''' IfcConnectionGeometry, letting a derived class's model constructor bind its own
            ''' table afterwards.
            ''' </summary>
            Protected Sub New(ByVal dummy As Boolean)
                MyBase.New(dummy)
            End Sub

            Public Sub New(ByVal model As DataCube.DataModel.Model)
                MyBase.New(True)
                Dim t As DataCube.DataModel.Table =  model.Tables ("IfcConnectionPointGeometry")
                SetTable(t, False)
            End Sub

            ''' <summary>
            ''' Typed as Ifc4Base rather than a point class, so the getter returns whatever wrapper
            ''' the factory builds for the referenced row, with no type check.
            ''' </summary>
            Public Property PointOnRelatingElement As Ifc4Base
                Get
                    Return Factory.GetWrapper(MyBase.GetReferencedRow("PointOnRelatingElement"))
                End Get
                Set(ByVal value As Ifc4Base)
                    ' Stores the referenced object's Row, not the wrapper; value must not be
                    ' Nothing, because reading value.Row on Nothing throws NullReferenceException
                    ' before anything is written.
                    SetReferencedRow("PointOnRelatingElement", value.Row)
                End Set
            End Property

            Public Property PointOnRelatedElement As Ifc4Base
                Get
                    Return Factory.GetWrapper(MyBase.GetReferencedRow("PointOnRelatedElement"))
                End Get
                Set(ByVal value As Ifc4Base)
                    SetReferencedRow("PointOnRelatedElement", value.Row)
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Same two-reference pattern as the point connection, but over surface columns; it has no
        ''' protected Boolean constructor for subclasses to chain through.
        ''' </summary>
        Public Class IfcConnectionSurfaceGeometry
            Inherits IfcConnectionGeometry

            Public Sub New(ByVal row As Row)
                MyBase.New(row)
            End Sub

            Public Sub New(ByVal model As DataCube.DataModel.Model)
                MyBase.New(True)
                Dim t As DataCube.DataModel.Table =  model.Tables ("IfcConnectionSurfaceGeometry")
                SetTable(t, False)
            End Sub

            Public Property SurfaceOnRelatingElement As Ifc4Base
                Get
                    ' Returns a general Ifc4Base; callers needing a specific surface class must
                    ' cast and handle a mismatch themselves.
                    Return Factory.GetWrapper(MyBase.GetReferencedRow("SurfaceOnRelatingElement"))
                End Get
                Set(ByVal value As Ifc4Base)
                    SetReferencedRow("SurfaceOnRelatingElement", value.Row)
                End Set
            End Property

            Public Property SurfaceOnRelatedElement As Ifc4Base
                Get
                    Return Factory.GetWrapper(MyBase.GetReferencedRow("SurfaceOnRelatedElement"))
                End Get
                Set(ByVal value As Ifc4Base)
                    SetReferencedRow("SurfaceOnRelatedElement", value.Row)
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Volume counterpart of the surface class, with the same constructor pair and the same
        ''' reference behaviour.
        ''' </summary>
        Public Class IfcConnectionVolumeGeometry
            Inherits IfcConnectionGeometry

            Public Sub New(ByVal row As Row)
                MyBase.New(row)
            End Sub

            Public Sub New(ByVal model As DataCube.DataModel.Model)
                MyBase.New(True)
                Dim t As DataCube.DataModel.Table =  model.Tables ("IfcConnectionVolumeGeometry")
                SetTable(t, False)
            End Sub

            Public Property VolumeOnRelatingElement As Ifc4Base
                Get
                    Return Factory.GetWrapper(MyBase.GetReferencedRow("VolumeOnRelatingElement"))
                End Get
                Set(ByVal value As Ifc4Base)
                    SetReferencedRow("VolumeOnRelatingElement", value.Row)
                End Set
            End Property

            Public Property VolumeOnRelatedElement As Ifc4Base
                Get
                    Return Factory.GetWrapper(MyBase.GetReferencedRow("VolumeOnRelatedElement"))
                End Get
                Set(ByVal value As Ifc4Base)
                    SetReferencedRow("VolumeOnRelatedElement", value.Row)
                End Set
            End Property

        End Class

End Namespace
