' Wraps a Row as a spine made of one referenced composite curve plus two separately stored lists
' of row references, one for profiles and one for 3D placements. Getters turn stored rows back
' into typed wrappers through Factory.GetWrapper and drop any that do not match the expected type.
' Setters do the reverse by collecting each wrapper's Row. Nothing here ties the two lists'
' lengths or order together.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>IfcSectionedSpine represents an axis along which profiles are arranged that define cross sections along points specified on the axis.</summary>
Public Class IfcSectionedSpine
    Inherits IfcGeometricRepresentationItem

    ''' <summary>Instantiate IfcSectionedSpine wrapper using data from a Row, usually supplied by a instance IfcSectionedSpine component</summary>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>Instantiate IfcSectionedSpine wrapper using default values, used to create new instance of component IfcSectionedSpine</summary>
    Public Sub New(model As Model)
        ' The base is built without a row, and the table lookup below binds the new wrapper to the
        ' model's table for this entity.
        MyBase.New(True)

        Dim table As Table = model.Tables(TableNames.IfcSectionedSpine)
        SetTable(table, False)
    End Sub

    'region Properties

    Public Property [SpineCurve] As IfcCompositeCurve
        Get
            Dim result As IfcCompositeCurve
            ' A missing reference, or a row that wraps to a non-curve type, gives Nothing.
            Dim entity As Ifc4Base = Factory.GetWrapper(GetReferencedRow(AttributeNames.SpineCurve))
            If (entity IsNot Nothing) AndAlso (TypeOf (entity) Is IfcCompositeCurve) Then
                result = DirectCast(entity, IfcCompositeCurve)
            Else
                result = Nothing
            End If
            Return result
        End Get
        Set(value As IfcCompositeCurve)
            ' The value must not be Nothing, because its Row is read.
            SetReferencedRow(AttributeNames.SpineCurve, value.Row)
        End Set
    End Property

    Public Property [CrossSections] As List(Of IfcProfileDef)
        Get
            ' Each read builds a new list, which is empty when nothing is referenced. Adding to
            ' the returned list does not change the stored references; assign the property to
            ' write.
            Dim result As New List(Of IfcProfileDef)
            Dim rows As List(Of Row) = GetReferencedRowList(AttributeNames.CrossSections)
            Dim entity As Ifc4Base
            If (rows IsNot Nothing) AndAlso (rows.Count > 0) Then
                For Each row As Row In rows
                    entity = Factory.GetWrapper(row)
                    ' Rows that wrap to Nothing or to a non-profile type are skipped. For example,
                    ' three stored rows with one unrecognised give two profiles, which shifts the
                    ' later indices.
                    If (entity IsNot Nothing) AndAlso (TypeOf (entity) Is IfcProfileDef) Then
                        result.Add(DirectCast(entity, IfcProfileDef))
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcProfileDef))
            ' Replaces the whole reference list with the wrappers' rows in the given order.
            ' Neither the list nor any element may be Nothing.
            Dim rows As New List(Of Row)
            For Each w As IfcProfileDef In value
                rows.Add(w.Row)
            Next
            SetReferencedRowList(AttributeNames.CrossSections, rows)
        End Set
    End Property

    ''' <summary>
    ''' Uses the same read and write pattern as CrossSections, filtered to IfcAxis2Placement3D.
    ''' Because each list is filtered on its own, the two can return different counts even when
    ''' equal counts are stored.
    ''' </summary>
    Public Property [CrossSectionPositions] As List(Of IfcAxis2Placement3D)
        Get
            Dim result As New List(Of IfcAxis2Placement3D)
            Dim rows As List(Of Row) = GetReferencedRowList(AttributeNames.CrossSectionPositions)
            Dim entity As Ifc4Base
            If (rows IsNot Nothing) AndAlso (rows.Count > 0) Then
                For Each row As Row In rows
                    entity = Factory.GetWrapper(row)
                    If (entity IsNot Nothing) AndAlso (TypeOf (entity) Is IfcAxis2Placement3D) Then
                        result.Add(DirectCast(entity, IfcAxis2Placement3D))
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcAxis2Placement3D))
            Dim rows As New List(Of Row)
            For Each w As IfcAxis2Placement3D In value
                rows.Add(w.Row)
            Next
            SetReferencedRowList(AttributeNames.CrossSectionPositions, rows)
        End Set
    End Property

    'endregion

End Class
End Namespace
