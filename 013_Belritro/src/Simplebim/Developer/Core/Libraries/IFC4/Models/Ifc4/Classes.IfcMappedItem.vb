' Wraps a row as an IFC4 mapped item, which links a representation map to a Cartesian
' transformation operator through two row references. Each getter turns the stored row back into a
' typed wrapper with Factory.GetWrapper. Each setter stores only the Row of the object it is
' given, so both ends must be wrappers backed by rows.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcMappedItem
        Inherits IfcRepresentationItem

#Region " Constructors "
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcMappedItems"), False)
        End Sub
#End Region


#Region " Attributes "
        Public Property MappingSource() As IfcRepresentationMap
            Get
                Dim result As IfcRepresentationMap
                ' The getter returns Nothing instead of throwing when no row is referenced or when
                ' the factory yields a wrapper of another type, so callers must check for Nothing.
                Dim instance As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("MappingSource"))
                If instance IsNot Nothing AndAlso TypeOf instance Is IfcRepresentationMap Then
                    result = CType(instance, IfcRepresentationMap)
                Else
                    result = Nothing
                End If
                Return result
            End Get
            Set(ByVal value As IfcRepresentationMap)
                ' Only the underlying Row is stored, not the wrapper object. Assigning Nothing
                ' throws a NullReferenceException because value.Row is read unconditionally.
                Me.SetReferencedRow("MappingSource", value.Row)
            End Set
        End Property

        Public Property MappingTarget() As IfcCartesianTransformationOperator
            Get
                Dim result As IfcCartesianTransformationOperator
                Dim instance As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("MappingTarget"))
                If instance IsNot Nothing AndAlso TypeOf instance Is IfcCartesianTransformationOperator Then
                    result = CType(instance, IfcCartesianTransformationOperator)
                Else
                    result = Nothing
                End If
                Return result
            End Get
            Set(ByVal value As IfcCartesianTransformationOperator)
                Me.SetReferencedRow("MappingTarget", value.Row)
            End Set
        End Property

#End Region


    End Class
End Namespace
