' Extends a table include/exclude rule with a row filter made of a column, a string operator, a
' list of values and a case-sensitivity flag, all kept as raw input. The two constructors differ
' only in passing a highlight color on to IncludeExcludeTableView. The operator and the case flag
' are resolved through ResolveStringOperator and ResolveBoolean each time they are read. IsValid
' first applies the base table check and then checks the filter fields.
Imports SBIM = Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace TemplateItem

    Public Class IncludeExcludeRowViewsBasedOnStringValues
        Inherits IncludeExcludeTableView

        Public Sub New(ByVal tableKeyOrName As String, includeOrExclude As String, findColumnKeyOrName As String, findStringOperator As String, findValues As List(Of String), findCaseSensitive As String)
            MyBase.New(tableKeyOrName, includeOrExclude)
            Me.FindColumnKeyOrName = findColumnKeyOrName
            Me.FindStringOperator = findStringOperator
            ' The list reference is stored as passed, not copied.
            Me.FindValues = findValues
            Me.FindCaseSensitive = findCaseSensitive
        End Sub

        Public Sub New(ByVal tableKeyOrName As String, includeOrExclude As String, findColumnKeyOrName As String, findStringOperator As String, findValues As List(Of String), findCaseSensitive As String, color As Drawing.Color)
            MyBase.New(tableKeyOrName, includeOrExclude, color)
            Me.FindColumnKeyOrName = findColumnKeyOrName
            Me.FindStringOperator = findStringOperator
            Me.FindValues = findValues
            Me.FindCaseSensitive = findCaseSensitive
        End Sub

        Public Property FindColumnKeyOrName As String
        Public Property FindStringOperator As String
        Public ReadOnly Property FindStringOperatorResolved As SBIM.StringOperator
            Get
                Return ResolveStringOperator(FindStringOperator)
            End Get
        End Property
        Public Property FindValues As List(Of String)
        Public Property FindCaseSensitive As String
        Public ReadOnly Property FindCaseSensitiveResolved As Boolean
            Get
                Dim resolvedValue = ResolveBoolean(FindCaseSensitive)

                ' Missing or unrecognised case-sensitivity text means case-sensitive matching.
                If resolvedValue Is Nothing Then
                    Return True
                Else
                    Return resolvedValue
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' The base check only requires a non-empty table key or name.
                If MyBase.IsValid Then
                    Dim resolvedOperator = FindStringOperatorResolved

                    ' Both a blank find column and an operator that resolves to None make the rule
                    ' invalid.
                    If String.IsNullOrEmpty(FindColumnKeyOrName) OrElse resolvedOperator = SBIM.StringOperator.None Then
                        Return False
                    Else
                        ' Every operator ResolveStringOperator gives compares text, so values are needed.
                        If True Then
                            ' An empty list fails validation even when the table, column and
                            ' operator are all usable.
                            If FindValues.Count = 0 Then
                                Return False
                            Else
                                Return True
                            End If
                        Else
                            Return True
                        End If
                    End If
                Else
                    Return False
                End If
            End Get
        End Property

    End Class

End Namespace
