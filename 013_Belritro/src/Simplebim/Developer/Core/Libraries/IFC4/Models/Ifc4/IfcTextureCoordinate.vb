' Abstract base for texture-coordinate wrappers that holds one list of references in column
' "TXCRDMPSLC" and surfaces them as IfcSurfaceTexture objects. Subclasses choose the table in
' their own constructors.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcTextureCoordinate
    Inherits IfcPresentationItem
    
    Protected Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
    
    ''' <summary>
    ''' Each read builds a fresh list, so changes to the returned list leave the model unchanged
    ''' until the list is assigned back through the setter.
    ''' </summary>
    Public Property Maps As List(Of IfcSurfaceTexture)
        Get
            Dim newValue As List(Of IfcSurfaceTexture) = New List(Of IfcSurfaceTexture)
            Dim rowList As List(Of Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = Me.GetReferencedRowList("TXCRDMPSLC")
            If ((Not (rowList) Is Nothing)  _
                        AndAlso (rowList.Count > 0)) Then
                Dim wrapper As Ifc4Base
                Dim enumerator As List(Of Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row).Enumerator = rowList.GetEnumerator
                Try 
                    Do While enumerator.MoveNext
                        wrapper = Factory.GetWrapper(enumerator.Current)
                        ' Rows whose wrapper is Nothing or not an IfcSurfaceTexture are skipped.
                        ' For example, three referenced rows with one of another type give a
                        ' two-item list.
                        If ((Not (wrapper) Is Nothing)  _
                                    AndAlso (TypeOf wrapper Is IfcSurfaceTexture)) Then
                            newValue.Add(CType(wrapper,IfcSurfaceTexture))
                        End If
                    Loop
                Finally
                    enumerator.Dispose
                End Try
            End If
            Return newValue
        End Get
        Set
            ' Replaces the whole reference list with the entities' rows, in order. The value and
            ' each element must be non-Nothing, because GetEnumerator and Row are read on them.
            Dim list As List(Of Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = New List(Of Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            Dim enumerator As List(Of IfcSurfaceTexture).Enumerator = value.GetEnumerator
            Try 
                Do While enumerator.MoveNext
                    Dim entity As IfcSurfaceTexture = enumerator.Current
                    list.Add(entity.Row)
                Loop
            Finally
                enumerator.Dispose
            End Try
            Me.SetReferencedRowList("TXCRDMPSLC", list)
        End Set
    End Property
End Class
End Namespace
