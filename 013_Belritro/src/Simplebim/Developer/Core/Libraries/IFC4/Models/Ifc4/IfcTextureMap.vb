' Concrete texture-coordinate wrapper on the "TEXTUREMP" table that adds an ordered list of
' IfcTextureVertex references and a single IfcFace reference to the inherited Maps list. Reads
' turn stored rows into typed wrappers through Factory.GetWrapper and drop any of another type;
' writes store each wrapper's Row.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTextureMap
    Inherits IfcTextureCoordinate
    
    Public Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(true)
        Dim table As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables.Item("TEXTUREMP")
        Me.SetTable(table, false)
    End Sub
    
    ''' <summary>
    ''' As with Maps, each get returns a new list, so edits to it take effect only when the list is
    ''' assigned back.
    ''' </summary>
    Public Property Vertices As List(Of IfcTextureVertex)
        Get
            Dim newValue As List(Of IfcTextureVertex) = New List(Of IfcTextureVertex)
            Dim rowList As List(Of Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = Me.GetReferencedRowList("TEXTURMPVRT")
            If ((Not (rowList) Is Nothing)  _
                        AndAlso (rowList.Count > 0)) Then
                Dim wrapper As Ifc4Base
                Dim enumerator As List(Of Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row).Enumerator = rowList.GetEnumerator
                Try 
                    Do While enumerator.MoveNext
                        wrapper = Factory.GetWrapper(enumerator.Current)
                        ' A referenced row that wraps anything other than an IfcTextureVertex
                        ' never appears in the result. When no rows are referenced, the result is
                        ' an empty list, not Nothing.
                        If ((Not (wrapper) Is Nothing)  _
                                    AndAlso (TypeOf wrapper Is IfcTextureVertex)) Then
                            newValue.Add(CType(wrapper,IfcTextureVertex))
                        End If
                    Loop
                Finally
                    enumerator.Dispose
                End Try
            End If
            Return newValue
        End Get
        Set
            ' Row order follows list order. A Nothing list or element fails when GetEnumerator or
            ' Row is read on it.
            Dim list As List(Of Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = New List(Of Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            Dim enumerator As List(Of IfcTextureVertex).Enumerator = value.GetEnumerator
            Try 
                Do While enumerator.MoveNext
                    Dim entity As IfcTextureVertex = enumerator.Current
                    list.Add(entity.Row)
                Loop
            Finally
                enumerator.Dispose
            End Try
            Me.SetReferencedRowList("TEXTURMPVRT", list)
        End Set
    End Property
    
    Public Property MappedTo As IfcFace
        Get
            Dim func As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("MPDT"))
            ' If the referenced row's wrapper is missing or is not an IfcFace, the getter returns
            ' Nothing rather than a wrong-typed object.
            If ((Not (func) Is Nothing)  _
                        AndAlso (TypeOf func Is IfcFace)) Then
                Return CType(func,IfcFace)
            End If
            Return Nothing
        End Get
        Set
            ' The value must not be Nothing, since its Row is read before it is stored.
            Me.SetReferencedRow("MPDT", value.Row)
        End Set
    End Property
End Class
End Namespace
