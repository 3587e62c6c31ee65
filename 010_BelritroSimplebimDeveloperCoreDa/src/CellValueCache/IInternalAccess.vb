' Defines an abstract cache of object references that is tied to one object number, along with a
' row index that keeps object identifiers for one ACID/AGID pair. The abstract cache leaves
' counting, lookup, closing, trimming and listing of references, cells and cell keys to derived
' classes. RowIndexList keeps its identifiers in a plain list. That list serves Add, Remove,
' Contains, enumeration and conversion into a ReferenceValueList, until Close releases it. A
' parameterless constructor for a partial event-args class closes the file.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Global.CellValueCache

    ''' <summary> オブジェクト参照のキャッシュの基底クラスを表します </summary>
    Friend MustInherit Class ReferenceCacheBase

        ''' <summary> オブジェクト番号を取得します </summary>
        Friend ReadOnly Property ObjectNumber() As Integer

        ''' <summary>
        ''' The object number is set only here, because the property is read-only.
        ''' </summary>
        Friend Sub New(number As Integer)
            Me.ObjectNumber = number
        End Sub

        ''' <summary> 要素数を取得します </summary>
        Friend MustOverride ReadOnly Property Count() As Integer

        ''' <summary> 指定した識別子の参照が含まれるかをチェックします </summary>
        Friend MustOverride Function Contains(acid As Integer, obid As Integer, agid As Integer) As Boolean

        ''' <summary> キャッシュを閉じます </summary>
        Friend MustOverride Sub Close()

        ''' <summary> 余分な容量を開放します </summary>
        Friend MustOverride Sub Deflate()

        ''' <summary> すべての参照を列挙します </summary>
        Friend MustOverride Function GetReferences() As ReferenceValueList

        ''' <summary>
        ''' These overloads narrow the references by project, by project and geometry, or by
        ''' classification and identity within a model; derived classes do the filtering.
        ''' </summary>
        Friend MustOverride Function GetReferences(projectid As Integer) As ReferenceValueList

        Friend MustOverride Function GetReferences(projectid As Integer, geometryid As Integer) As ReferenceValueList

        Friend MustOverride Function GetReferences(agidK As ClassificationBase, obid As IdentityBase, cc As Model) As ReferenceValueList

        Friend MustOverride Function GetObjectReferences(obid As IdentityBase, dmodel As Model) As ReferenceValueList

        Friend MustOverride Function GetCells(dataModel As Model) As List(Of Cell)

        Friend MustOverride Function GetCellKeys(dataModel As Model) As List(Of CellKey)

    End Class

End Namespace

Namespace Global.RowIndexing

    ''' <summary> セルの関連オブジェクト要素を表します </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Friend Class RowIndexList
        Inherits RowIndexBase

        ''' <summary>
        ''' Holds identifiers in insertion order and keeps duplicates, so one id can appear several
        ''' times.
        ''' </summary>
        Private m_ObjectIds As List(Of Integer)

        ''' <summary> オブジェクト参照を追加します </summary>
        Friend Overrides Sub Add(objectId As Integer)
            ' Nothing checks for duplicates: adding 5 twice makes Count 2.
            m_ObjectIds.Add(objectId)
        End Sub

        ''' <summary> オブジェクト参照を削除します </summary>
        Friend Overrides Function Remove(groupId As Integer, objectId As Integer, removeAll As Boolean) As Boolean
            Dim t_result As Boolean
            If AGID = groupId Then
                ' List.Remove deletes only the first match and returns False when none is left, so
                ' each pass removes one copy. Example: with {5,7,5} and removeAll True, both 5s go
                ' and {7} remains; with False, only the first 5 goes.
                Do While m_ObjectIds.Remove(objectId)
                    t_result = True
                    If Not removeAll Then
                        Exit Do
                    End If
                Loop
            End If
            Return t_result
        End Function

        ''' <summary> オブジェクト参照を閉じます </summary>
        Friend Overrides Sub Close()
            ' Every other member reads the list, so Close must be the last call on the instance.
            m_ObjectIds = Nothing
        End Sub

        ''' <summary> オブジェクト参照を行参照リストに追加します </summary>
        Friend Overrides Sub AppendToRowReferenceList(rvl As ReferenceValueList)
            For Each obid As Integer In m_ObjectIds
                ' Each identifier is paired with this row's ACID, so duplicate identifiers give
                ' duplicate entries.
                rvl.Add(New ReferenceValue(ACID, obid))
            Next
        End Sub

        ''' <summary> オブジェクト参照を検査します </summary>
        Friend Overrides Function Contains(groupId As Integer, objectId As Integer) As Boolean
            Dim t_result As Boolean
            ' When the group differs, the answer is False and the list is not searched.
            If AGID = groupId Then
                t_result = m_ObjectIds.Contains(objectId)
            Else
                t_result = False
            End If
            Return t_result
        End Function

        ''' <summary> オブジェクト参照の合計数を取得します </summary>
        Friend Overrides ReadOnly Property Count() As Integer
            Get
                Return m_ObjectIds.Count
            End Get
        End Property

        ''' <summary> 余分な容量を開放します </summary>
        Friend Overrides Sub Deflate()
            m_ObjectIds.TrimExcess()
        End Sub

        ''' <summary> オブジェクト識別子の列挙子を取得します </summary>
        Friend Overrides Function GetEnumeratorInternal() As IEnumerator(Of Integer)
            Return m_ObjectIds.GetEnumerator()
        End Function

        ' デバッグビューのための書式設定された表示文字列を提供するプロパティ
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue() As String
            Get
                Try
                    ' If formatting throws, for example after Close, the exception message is
                    ' shown instead.
                    Return String.Format(KeyFactory.GetString(14074), ACID, AGID, Count)
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

    End Class

End Namespace

Partial Public Class TableViewRemovedEventArgs

    ''' <summary>
    ''' Only delegates to the base constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

End Class
