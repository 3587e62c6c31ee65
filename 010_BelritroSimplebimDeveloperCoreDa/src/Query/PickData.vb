Namespace Query
''' <summary>
''' Simple to read structure containing values to pick from.
''' If it has a Title, it will be shown as a Ribbon Group
'''    then in each ribbon page, you see a dropdown box with a label.
''' If the bitmap is set, it will have a Ribbon Page with a big image.
'''
''' Sections have a bool parameter, if the values are to be aligned to the left
''' or the default to the right. This should change, but we dont know how to
''' know the alignment.
'''
''' So the PickData should be shown as a Ribbon Group with a list of single
''' value dropdowns then.
''' </summary>
Public Class PickData

    Public Sub New(ByVal title As String)
        Me.Title = title
        Me.Sections = New List(Of PickDataSectionBase)
        Me.Bitmap = Nothing
    End Sub


    Public Sub New(ByVal title As String, ByVal bitmap As System.Drawing.Bitmap)
        Me.Title = title
        Me.Sections = New List(Of PickDataSectionBase)
        Me.Bitmap = bitmap
    End Sub

    Public Property Title As String

    ''' <summary>
    ''' The reference cannot be replaced, but callers fill this list directly. Lookups follow its
    ''' order.
    ''' </summary>
    Public ReadOnly Property Sections As List(Of PickDataSectionBase)

    Public Function GetSectionByKey(ByVal key As String) As PickDataSectionBase
        For Each section In Me.Sections
            ' The first section in list order wins, so a key that differs only in case hides any
            ' later one. A null key matches nothing and gives Nothing.
            If (section.Key.Equals(key, StringComparison.OrdinalIgnoreCase)) Then
                Return section
            End If
        Next

        Return Nothing
    End Function


    Public ReadOnly Property HasSectionItems As Boolean
        Get
            ' Returns on the first section with at least one item. An empty Sections list gives
            ' False.
            For Each item As PickDataSectionBase In Me.Sections
                If (Not item.HasItems) Then
                    Continue For
                End If

                Return True
            Next

            Return False
        End Get
    End Property

    ''' <summary>
    ''' False when the title-only constructor is used or Nothing is passed, because Bitmap is set
    ''' only at construction.
    ''' </summary>
    Public ReadOnly Property HasBitmap As Boolean
        Get
            Return Me.Bitmap IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Bitmap As System.Drawing.Bitmap

End Class

Public MustInherit Class PickDataSectionBase

    Protected Sub New(ByVal key As String, ByVal name As String)
        Me.Key = key
        Me.Name = name
        ' Starts at 0 and is not derived from ItemCount. Callers set it separately.
        Me.VisibleItemCount = 0
    End Sub

    Public ReadOnly Property Key As String

    Public ReadOnly Property Name As String

    Public Property VisibleItemCount As Integer

    Public MustOverride ReadOnly Property HasItems As Boolean

    Public MustOverride ReadOnly Property ItemCount As Integer

End Class

Public Class PickDataSectionSingle
    Inherits PickDataSectionBase

    ''' <summary>
    ''' Keys are unique and are enumerated in sorted order, not insertion order.
    ''' </summary>
    Public ReadOnly Property Items As SortedDictionary(Of String, String)
    Public ReadOnly Property ValueAlignRight As Boolean

    Public Sub New(ByVal key As String, ByVal name As String, ByVal valueAlignRight As Boolean)
        MyBase.New(key, name)
        Me.Items = New SortedDictionary(Of String, String)
        Me.ValueAlignRight = valueAlignRight
    End Sub

    Public Overrides ReadOnly Property HasItems As Boolean
        Get
            Return Me.Items.Count > 0
        End Get
    End Property

    Public Overrides ReadOnly Property ItemCount As Integer
        Get
            Return Me.Items.Count
        End Get
    End Property

End Class

Public Class PickDataSectionTuple
    Inherits PickDataSectionBase

    Public ReadOnly Property Items As SortedDictionary(Of String, Tuple(Of String, String))

    Public Sub New(ByVal key As String, ByVal name As String)
        MyBase.New(key, name)
        Me.Items = New SortedDictionary(Of String, Tuple(Of String, String))
    End Sub

    Public Overrides ReadOnly Property HasItems As Boolean
        Get
            Return Me.Items.Count > 0
        End Get
    End Property

    Public Overrides ReadOnly Property ItemCount As Integer
        Get
            Return Me.Items.Count
        End Get
    End Property

End Class
End Namespace
