' Wraps a data-cube row as a type-definition relationship and exposes its two reference columns as
' typed objects. Reads fetch the stored rows with GetReferencedRow or GetReferencedRowList, turn
' each one back into a wrapper with Factory.GetWrapper, then filter by type. Writes go the other
' way: they take Row from each wrapper and store it with SetReferencedRow or SetReferencedRowList.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace  Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRelDefinesByType
    Inherits IfcRelDefines


    ''' <summary>
    ''' Wraps a row that already exists; the base class receives it unchanged.
    ''' </summary>
    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Sub New(ByVal model As Model)
        MyBase.New(True)
        ' The table is looked up by its constant key, so the model has to hold a table under that
        ' key.
        Dim table As Table = model.Tables(IFCConstants.IFCRELDEFINESBYTYPE)
        SetTable(table, False)
    End Sub

    ''' <summary>
    ''' RelatedObjects : SET [1:?] OF IfcObject
    ''' </summary>
    Public Property RelatedObjects() As List(Of IfcObject)
        Get
            Dim objects As New List(Of IfcObject)
            Dim list As List(Of Row) = GetReferencedRowList(IFCRELDEFINESBYTYPE.RELATEDOBJECTS)
            ' When no rows come back the loop is skipped, and the empty list is still returned, so
            ' callers never get Nothing.
            If Not list Is Nothing AndAlso list.Count > 0 Then
                Dim wrapper As Ifc4Base
                For Each row As Row In list
                    wrapper = Factory.GetWrapper(row)
                    If Not wrapper Is Nothing Then
                        ' Rows whose wrapper is another type are dropped; for example, three
                        ' stored rows where one wraps to a non-object give a list of two.
                        If TypeOf wrapper Is IfcObject Then
                            ' The Ifc4Base value is narrowed to IfcObject implicitly, and the
                            ' TypeOf test above is what lets that conversion succeed.
                            objects.Add(wrapper)
                        End If
                    End If
                Next
            End If
            Return objects
        End Get
        Set(value As List(Of IfcObject))
            Dim list As New List(Of Row)
            ' value must not be Nothing; the row order follows the input list.
            For Each item In value
                list.Add(item.Row)
            Next
            SetReferencedRowList(IFCRELDEFINESBYTYPE.RELATEDOBJECTS, list)
        End Set
    End Property

    ''' <summary>
    ''' RelatingType : IfcTypeObject
    ''' </summary>
    Public Property RelatingType() As IfcTypeObject
        Get
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELDEFINESBYTYPE.RELATINGTYPE))
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcTypeObject Then
                Return DirectCast(wrapper, IfcTypeObject)
            End If
            Return Nothing
        End Get
        Set(value As IfcTypeObject)
            ' value must not be Nothing, since its Row is read before storing.
            SetReferencedRow(IFCRELDEFINESBYTYPE.RELATINGTYPE, value.Row)
        End Set
    End Property

End Class
End Namespace
