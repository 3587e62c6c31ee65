Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.nNhhuKj62wVVLHmH4kE

    ''' <summary>
    ''' 辞書のエクステンションです。
    ''' </summary>
    Friend Class FragmentDictionary
        Inherits Dictionary(Of Integer, Global.ReferencedByIndexes.ReferencedByIndexBase)

#Region "メソッド"

        ''' <summary>
        ''' インスタンスを初期化します。
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' キーをもとに子を取得します。
        ''' </summary>
        ''' <param name="Key">Key</param>
        ''' <returns></returns>
        Friend Function GetChild(ByVal Key As Integer) As Global.ReferencedByIndexes.ReferencedByIndexBase

            ' A missing key gets a new empty record, so every lookup leaves an entry behind.
            Dim Item_s As Global.ReferencedByIndexes.ReferencedByIndexBase = Nothing

            If Not Me.TryGetValue(Key, Item_s) Then

                Item_s = New k.LkIeqrj1lRRFeWW4DGQ(Key)

                Me.Add(Key, Item_s)

            End If

            Return Item_s

        End Function

        ''' <summary>
        ''' キーをもとに要素を削除します。
        ''' </summary>
        ''' <param name="Key">Key</param>
        Friend Sub RemoveChild(ByVal Key As Integer)

            Dim Item_s As Global.ReferencedByIndexes.ReferencedByIndexBase = Nothing

            If Me.TryGetValue(Key, Item_s) Then

                ' The record is closed before its key is dropped, so it is never left unclosed
                ' after removal.
                Item_s.Close()

                Me.Remove(Key)

            End If

        End Sub

        ''' <summary>
        ''' キーをもとに範囲インデックスを挿入します。
        ''' </summary>
        ''' <param name="Key">Key</param>
        ''' <param name="R0">インデックスの範囲 行[0]</param>
        ''' <param name="R1">インデックスの範囲 行[1]</param>
        ''' <param name="CD">深度カウンタ</param>
        Friend Sub InsertRange(ByVal Key As Integer, ByVal R0 As Integer, ByVal R1 As Integer, ByVal CD As Integer)

            Dim Item_s As Global.ReferencedByIndexes.ReferencedByIndexBase = Nothing

            If Not Me.TryGetValue(Key, Item_s) Then
                ' GetChild adds an empty record for a missing key, so the first branch below then
                ' turns it into a single range.
                Item_s = Me.GetChild(Key)
            End If

            If TypeOf Item_s Is k.LkIeqrj1lRRFeWW4DGQ Then

                Dim Single_s As New stPyvljBRu50LH5LsVB.gS1hMVjP7gSpe2dAgqc(Key, R0, R1, CD)

                Me(Key) = Single_s

            ElseIf TypeOf Item_s Is stPyvljBRu50LH5LsVB.gS1hMVjP7gSpe2dAgqc Then

                Dim Single_s As stPyvljBRu50LH5LsVB.gS1hMVjP7gSpe2dAgqc = DirectCast(Item_s, stPyvljBRu50LH5LsVB.gS1hMVjP7gSpe2dAgqc)

                ' When gROFRiTd5() equals R1, the record becomes a block that takes only the
                ' depth; otherwise it becomes a range list.
                If Single_s.gROFRiTd5() = R1 Then

                    ' Blockにする
                    Dim Block_s As New edb7qrjUAy26hc1G520.jlwGPnjp03nXdlamdsZ(Single_s)

                    Block_s.vEkj7JpQb(CD)

                    Me(Key) = Block_s

                Else

                    Dim Range_s As New SQ7PvRjboiN0i52QS8P.w(Single_s)

                    Range_s.vEkj7JpQb(R0, R1, CD)

                    Me(Key) = Range_s

                End If

            ElseIf TypeOf Item_s Is edb7qrjUAy26hc1G520.jlwGPnjp03nXdlamdsZ Then

                Dim Block_s As edb7qrjUAy26hc1G520.jlwGPnjp03nXdlamdsZ = DirectCast(Item_s, edb7qrjUAy26hc1G520.jlwGPnjp03nXdlamdsZ)

                ' A matching R1 only adds a depth to the block. Any other R1 turns it into a range
                ' list.
                If Block_s.Z6w2ZiSCj() = R1 Then

                    Block_s.vEkj7JpQb(CD)

                Else

                    Dim Range_s As New SQ7PvRjboiN0i52QS8P.w(Block_s)

                    Range_s.vEkj7JpQb(R0, R1, CD)

                    Me(Key) = Range_s

                End If

            Else

                ' Any record not in one of the other three forms is taken as a range list, so a
                ' fourth form would throw InvalidCastException here.
                Dim Range_s As SQ7PvRjboiN0i52QS8P.w = DirectCast(Item_s, SQ7PvRjboiN0i52QS8P.w)

                Range_s.vEkj7JpQb(R0, R1, CD)

            End If

        End Sub

        ''' <summary>
        ''' キーをもとに範囲インデックスを削除します。
        ''' </summary>
        ''' <param name="Key">Key</param>
        ''' <param name="R0">インデックスの範囲 行[0]</param>
        ''' <param name="R1">インデックスの範囲 行[1]</param>
        ''' <param name="CD">深度カウンタ</param>
        ''' <returns>正否</returns>
        Friend Function RemoveRange(ByVal Key As Integer, ByVal R0 As Integer, ByVal R1 As Integer, ByVal CD As Integer) As Boolean

            Dim Item_s As Global.ReferencedByIndexes.ReferencedByIndexBase = Nothing

            If Not Me.TryGetValue(Key, Item_s) Then
                Return False
            End If

            If TypeOf Item_s Is k.LkIeqrj1lRRFeWW4DGQ Then

                Return False

            ElseIf TypeOf Item_s Is stPyvljBRu50LH5LsVB.gS1hMVjP7gSpe2dAgqc Then

                Dim Single_s As stPyvljBRu50LH5LsVB.gS1hMVjP7gSpe2dAgqc = DirectCast(Item_s, stPyvljBRu50LH5LsVB.gS1hMVjP7gSpe2dAgqc)

                ' A single range is matched on depth only; R0 and R1 are not consulted.
                If Single_s.Z6w2ZiSCj() <> CD Then
                    Return False
                End If

                Dim Empty_s As Global.ReferencedByIndexes.ReferencedByIndexBase = New k.LkIeqrj1lRRFeWW4DGQ(Single_s)

                Me(Empty_s.afh()) = Empty_s

                Return True

            ElseIf TypeOf Item_s Is edb7qrjUAy26hc1G520.jlwGPnjp03nXdlamdsZ Then

                Dim Block_s As edb7qrjUAy26hc1G520.jlwGPnjp03nXdlamdsZ = DirectCast(Item_s, edb7qrjUAy26hc1G520.jlwGPnjp03nXdlamdsZ)

                If Not Block_s.j3H8k8lZd(R1, CD) Then
                    Return False
                End If

                ' An emptied record reverts to the empty form, and its key stays in the
                ' dictionary.
                If Block_s.Count = 0 Then

                    Dim Empty_s As Global.ReferencedByIndexes.ReferencedByIndexBase = New k.LkIeqrj1lRRFeWW4DGQ(Block_s)

                    Me(Empty_s.afh()) = Empty_s

                    Return True

                End If

            ElseIf TypeOf Item_s Is SQ7PvRjboiN0i52QS8P.w Then

                Dim Range_s As SQ7PvRjboiN0i52QS8P.w = DirectCast(Item_s, SQ7PvRjboiN0i52QS8P.w)

                If Not Range_s.j3H8k8lZd(R1, CD) Then
                    Return False
                End If

                If Range_s.Count = 0 Then

                    Dim Empty_s As Global.ReferencedByIndexes.ReferencedByIndexBase = New k.LkIeqrj1lRRFeWW4DGQ(Range_s)

                    Me(Empty_s.afh()) = Empty_s

                    Return True

                End If

            End If

            ' This is also reached after a successful removal that leaves entries, so False alone
            ' does not mean nothing was removed.
            Return False

        End Function

        ''' <summary>
        ''' すべてのフラグメントを圧縮します。
        ''' </summary>
        Friend Sub DeflateAll()

            Dim Item_s As Global.ReferencedByIndexes.ReferencedByIndexBase

            For Each Item_s In Me.Values

                ' Each record compresses itself. No record changes form here.
                Item_s.Deflate()

            Next

        End Sub

#End Region

        ''' <summary>
        ''' フラグメント数を取得します。
        ''' </summary>
        Friend ReadOnly Property FragmentCount As Integer
            Get

                Dim CC As Integer = 0
                Dim Item_s As Global.ReferencedByIndexes.ReferencedByIndexBase

                For Each Item_s In Me.Values

                    ' This is a sum over all forms. For example, counts 3, 0 and 2 give 5. An
                    ' Integer overflow throws OverflowException.
                    CC = CC + Item_s.Count

                Next

                Return CC

            End Get
        End Property

    End Class

End Namespace
