' Sets or clears a 3D appearance override on a group of row views and records how to reverse the
' change. The constructors build an Appearance3DInfo from a color and/or transparency, or pass
' Nothing for every part when given rows alone. InternalExecute either applies one shared cube
' appearance to the rows or, when Info.IsEmpty, removes their overrides. Either way it fills _Undo
' with further SetRowViewAppearance commands that restore each row's previous override or lack of
' one.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Commands
    Public Class SetRowViewAppearance
        Inherits ModelViewCommandBase

        ''' <summary>
        ''' When set, the command targets the table's in-scope rows instead of _Rows, and ModelView
        ''' is taken from this table.
        ''' </summary>
        Dim _Table As TableView = Nothing
        Dim _Rows As RowViewCollection
        Dim _Info As Appearance3DInfo
        ''' <summary>
        ''' Rebuilt on every InternalExecute, so it only describes the most recent run.
        ''' </summary>
        Dim _Undo As ModelViewCommandGroup

        Public Sub New(ByVal rows As IEnumerable(Of RowView))
            _Rows = New RowViewCollection(rows)
            ' Every appearance part is Nothing; the undo step for rows that had no override is
            ' built through this constructor.
            _Info = New Appearance3DInfo(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        End Sub

        Public Sub New(ByVal rows As IEnumerable(Of RowView), ByVal info As Appearance3DInfo)
            _Rows = New RowViewCollection(rows)
            _Info = info
        End Sub

        Public Sub New(ByVal rows As IEnumerable(Of RowView), ByVal color As Color, ByVal transparency As Transparency)
            _Rows = New RowViewCollection(rows)
            ' The same color is passed both as the first argument and as three ColorOrFactor
            ' arguments, with transparency as the second.
            _Info = New Appearance3DInfo(color, transparency, New ColorOrFactor(color), New ColorOrFactor(color), Nothing, Nothing, New ColorOrFactor(color), Nothing, Nothing)
        End Sub

        Public Sub New(ByVal rows As IEnumerable(Of RowView), ByVal color As Color)
            _Rows = New RowViewCollection(rows)
            _Info = New Appearance3DInfo(color, Nothing, New ColorOrFactor(color), New ColorOrFactor(color), Nothing, Nothing, New ColorOrFactor(color), Nothing, Nothing)
        End Sub

        Public Sub New(ByVal rows As IEnumerable(Of RowView), ByVal transparency As Transparency)
            _Rows = New RowViewCollection(rows)
            _Info = New Appearance3DInfo(Nothing, transparency, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        End Sub

        Public Overrides ReadOnly Property ModelView As DataModelView.ModelView
            Get
                If _Table IsNot Nothing Then Return _Table.ModelView
                ' With no table and no rows there is no model view, which makes InternalExecute
                ' return False.
                If _Rows Is Nothing OrElse Rows.Count <= 0 Then Return Nothing
                Return _Rows.First.Table.ModelView
            End Get
        End Property

        Public ReadOnly Property Table As DataModelView.TableView
            Get
                Return _Table
            End Get
        End Property

        Public ReadOnly Property AllRows As Boolean
            Get
                Return _Table IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Rows As DataModelView.RowViewCollection
            Get
                Return _Rows
            End Get
        End Property

        Public ReadOnly Property Info As Appearance3DInfo
            Get
                Return _Info
            End Get
        End Property

        Public Overrides ReadOnly Property [IsUndoable] As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As Commands.CommandBase
            Get
                Return _Undo
            End Get
        End Property

        Friend Overloads Function InternalExecute() As Boolean
            Dim b As Boolean = False
            Dim a As Appearance3D = Nothing
            Dim cur As RowViewCollection = Nothing
            If ModelView Is Nothing Then Return False
            _Undo = New ModelViewCommandGroup(Me)
            Dim plain As New RowViewCollection
            Dim d As New Dictionary(Of Appearance3D, RowViewCollection)
            Dim rows As IEnumerable(Of RowView)
            If AllRows Then
                rows = Table.InScopeRows
            Else
                rows = Me.Rows
            End If
            If Not Info.IsEmpty Then
                ' Reuses an appearance already registered for an equal Info, so repeated runs do
                ' not add duplicates.
                ModelView.Cube.Appearances3D.TryGetItem(Info, a)
                If a Is Nothing Then
                    ' A fresh GUID keeps the new cube appearance's key distinct from existing
                    ' keys.
                    Dim key As String = Guid.NewGuid().ToString
                    a = ModelView.Cube.Appearances3D.Add(key, Info)
                End If
                ' Rows are grouped by their current override so the undo can restore each one.
                ' Rows already using a are skipped, and rows without an override go to plain.
                For Each r As RowView In rows
                    If r.HasAppearance3DOverride Then
                        If r.Appearance3DOverride.Key <> a.Key Then
                            If d.TryGetValue(r.Appearance3DOverride, cur) = False Then
                                cur = New RowViewCollection
                                d.Add(r.Appearance3DOverride, cur)
                            End If
                            cur.Add(r)
                            b = True
                        End If
                    Else
                        plain.Add(r)
                        b = True
                    End If
                Next
                If b Then
                    ' All rows are passed, including any that already use a; b only checks that at
                    ' least one actually changes.
                    ModelView.SetRowViewsAppearance3DOverride(a, rows)
                End If
            Else
                ' Only rows that currently have an override are removed and remembered; rows
                ' without one are left out of the call and the undo.
                Dim rows2 As New RowViewCollection
                For Each r As RowView In rows
                    If r.HasAppearance3DOverride Then
                        If d.TryGetValue(r.Appearance3DOverride, cur) = False Then
                            cur = New RowViewCollection
                            d.Add(r.Appearance3DOverride, cur)
                        End If
                        cur.Add(r)
                        rows2.Add(r)
                        b = True
                    End If
                Next
                If b Then
                    ModelView.RemoveRowViewsAppearance3DOverride(rows2)
                End If
            End If
            ' Example: rows A (no override), B (override X) and C (already a). Undo gets one
            ' command that gives A an all-Nothing info and one that restores X's info on B. C
            ' needs nothing.
            If b Then
                If plain.Count > 0 Then
                    Dim c As New SetRowViewAppearance(plain)
                    _Undo.Commands.Add(c)
                End If
                For Each p As KeyValuePair(Of Appearance3D, RowViewCollection) In d
                    Dim c As New SetRowViewAppearance(p.Value, p.Key.ToAppearance3DInfo)
                    _Undo.Commands.Add(c)
                Next
            End If
            ' False means nothing changed, including the case with no model view.
            Return b
        End Function
    End Class
End Namespace
