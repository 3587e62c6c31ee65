' Abstract base for items that select cells by comparing a column's string values against a list
' of find values. It holds the target, the find column, the raw operator and case-sensitivity
' texts, and the copy timing. The raw texts are resolved through TemplateItemBase on every read,
' and IsValid checks the resolved operator against the find values.
Imports Belritro.Simplebim.Developer.Core.DFactory
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace TemplateItem

    Public MustInherit Class FindStringCellValuesBase
        Inherits ModelDataItemBase

        ''' <summary>
        ''' The before-or-after timing is fixed at construction. The other settings remain writable
        ''' properties.
        ''' </summary>
        Public Sub New(target As SetCellValueTarget, targetKeyOrName As String, findColumnKeyOrName As String, findStringOperator As String, findValues As List(Of String), findCaseSensitive As String, beforeOrAfterCopy As BeforeOrAfter)
            Me.Target = target
            Me.TargetKeyOrName = targetKeyOrName
            Me.FindColumnKeyOrName = findColumnKeyOrName
            Me.FindStringOperator = findStringOperator
            Me.FindValues = findValues
            Me.FindCaseSensitive = findCaseSensitive
            _beforeOrAfterCopy = beforeOrAfterCopy

        End Sub

        Public Property Target As SetCellValueTarget

        Private ReadOnly _beforeOrAfterCopy As BeforeOrAfter
        Public ReadOnly Property BeforeOrAfterCopy As BeforeOrAfter
            Get
                Return Me._beforeOrAfterCopy
            End Get
        End Property

        Public Property TargetKeyOrName As String

        ''' <summary>
        ''' Uses a whitespace test, while IsValid uses only an empty test on the same name.
        ''' </summary>
        Public ReadOnly Property HasFindColumn As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(Me.FindColumnKeyOrName)
            End Get
        End Property


        Public Property FindColumnKeyOrName As String

        Public Property FindStringOperator As String

        Public ReadOnly Property FindStringOperatorResolved As StringOperator
            Get
                ' Resolved on every read with no caching, so a change to FindStringOperator takes
                ' effect at once. When this yields None, IsValid rejects the item.
                Return TemplateItemBase.ResolveStringOperator(Me.FindStringOperator)
            End Get
        End Property


        Public Property FindValues As List(Of String)

        Public Property FindCaseSensitive As String

        ''' <summary>
        ''' When ResolveBoolean returns no value, matching defaults to case-sensitive instead of
        ''' failing.
        ''' </summary>
        Public ReadOnly Property FindCaseSensitiveResolved As Boolean
            Get
                Dim resolved As Boolean? = TemplateItemBase.ResolveBoolean(Me.FindCaseSensitive)
                If resolved.HasValue Then
                    Return resolved.Value
                Else
                    Return True
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Dim resolvedOperator As StringOperator = Me.FindStringOperatorResolved

                ' The target and the find column must both be named. These are checked before the
                ' operator.
                If String.IsNullOrEmpty(Me.TargetKeyOrName) OrElse String.IsNullOrEmpty(Me.FindColumnKeyOrName) Then
                    Return False
                End If

                If resolvedOperator = StringOperator.None Then
                    Return False
                End If

                ' Equals may run with no find values. Every other operator needs at
                ' least one. FindValues must not be Nothing here, because Count is read without a
                ' check.
                If Not (resolvedOperator = StringOperator.Equals) AndAlso FindValues.Count = 0 Then
                    Return False

                Else
                    Return True
                End If

            End Get

        End Property


    End Class

End Namespace
