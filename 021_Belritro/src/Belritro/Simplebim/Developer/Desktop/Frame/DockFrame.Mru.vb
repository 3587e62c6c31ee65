Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

' The recent-file lists that DockFrame.Properties reads through Frame.ListCubeMruItemsInternal and
' Frame.ListDravaRexequenceMRUItemsInternal, and the FileRecord that BuiltInFunctions.CubeFiles writes
' (RecordOpened, RecordSaved, Clear): no piece declared them. The record keeps the frame's current
' cube file (DockFrame.FileName, read by SaveCube and the title) and the recent cube list.
Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Partial Public Class DockFrame

        Private _fileRecord As RecentFileRecord

        Private ReadOnly Property Frame As DockFrame
            Get
                Return Me
            End Get
        End Property

        Friend ReadOnly Property FileRecord As RecentFileRecord
            Get
                If _fileRecord Is Nothing Then
                    _fileRecord = New RecentFileRecord(Me)
                End If
                Return _fileRecord
            End Get
        End Property

        Friend ReadOnly Property ListCubeMruItemsInternal As ReadOnlyCollection(Of RibbonListItem)
            Get
                Return Me.FileRecord.Cubes.Items
            End Get
        End Property

        ''' <summary>
        ''' Adds a cube file to the recent-cube list (the ribbon manager calls it, late-bound, for
        ''' the files it opens).
        ''' </summary>
        Public Sub AddCubeToMruList(file As String)
            Me.FileRecord.Cubes.AddItem(New RibbonListItem(file, IO.Path.GetFileNameWithoutExtension(file)))
        End Sub

        Friend Function ListDravaRexequenceMRUItemsInternal(context As String) As ReadOnlyCollection(Of RibbonListItem)
            Return Me.FileRecord.GetSequenceList(context).Items
        End Function

    End Class

    ''' <summary>
    ''' The current cube file, recent cube files (newest first, at most ten) and recent input files
    ''' per cubifier sequence.
    ''' </summary>
    Friend Class RecentFileRecord

        Private ReadOnly _frame As DockFrame

        Friend Sub New(frame As DockFrame)
            _frame = frame
        End Sub

        Friend ReadOnly Property Cubes As New RibbonMruList("MruCube", String.Empty, 10)

        Private ReadOnly _sequences As New Dictionary(Of String, RibbonMruList)

        Friend Function GetSequenceList(context As String) As RibbonMruList
            If Not _sequences.ContainsKey(context) Then
                _sequences.Add(context, New RibbonMruList("MruCubifier", String.Empty, 10))
            End If
            Return _sequences(context)
        End Function

        Friend Sub RecordOpened(filePath As String)
            _frame.FileName = filePath
            Me.Cubes.AddItem(New RibbonListItem(filePath, IO.Path.GetFileNameWithoutExtension(filePath)))
        End Sub

        Friend Sub RecordSaved(filePath As String)
            Me.RecordOpened(filePath)
        End Sub

        Friend Sub AddExport(filePath As String, sequenceName As String)
            Me.GetSequenceList(sequenceName).AddItem(New RibbonListItem(filePath, IO.Path.GetFileName(filePath)))
        End Sub

        Friend Sub Clear()
            _frame.FileName = String.Empty
        End Sub

    End Class

End Namespace
