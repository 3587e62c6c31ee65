' Common base of template sections: each subclass supplies its items through ItemsAsBase and
' reports whether it is empty or valid. The counting members here walk that sequence. Every count
' returns 0 without enumerating when IsEmpty is true.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
Public MustInherit Class TemplateSectionBase
    Public MustOverride ReadOnly Property IsValid As Boolean
    Public MustOverride ReadOnly Property IsEmpty As Boolean
    Public ReadOnly Property ItemCount As Integer
        Get
            If IsEmpty Then
                Return 0
            Else
                Dim count As Integer
                ' Walks the whole sequence on each call, and subclasses that build their list on
                ' read rebuild it every time.
                For Each item As TemplateItemBase In ItemsAsBase
                    count += 1
                Next
                Return count
            End If
        End Get
    End Property
    Public ReadOnly Property ValidItemCount As Integer
        Get
            If IsEmpty Then
                Return 0
            Else
                Dim count As Integer
                For Each item As TemplateItemBase In ItemsAsBase
                    If (item.IsValid) Then
                        count += 1
                    End If
                Next
                Return count
            End If
        End Get
    End Property
    Public ReadOnly Property InvalidItemCount As Integer
        Get
            If IsEmpty Then
                Return 0
            Else
                Dim count As Integer
                For Each item As TemplateItemBase In ItemsAsBase
                    ' ValidItemCount and InvalidItemCount split the same items, so their sum
                    ' equals ItemCount.
                    If Not item.IsValid Then
                        count += 1
                    End If
                Next
                Return count
            End If
        End Get
    End Property

    Public ReadOnly Property Last As TemplateItemBase
        Get
            ' Enumerable.Last throws InvalidOperationException when the section has no items.
            Return ItemsAsBase.Last()
        End Get
    End Property

    Public MustOverride ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)

    Public MustOverride ReadOnly Property SectionType As TemplateSections
End Class
End Namespace
