Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Math

Namespace TemplateItem


    ''' <summary>
    ''' Filter class for checking DataGrid RowView values.
    ''' </summary>
    Public Class SetRowViewAppearanceBasedOnStringValues
        Inherits SetRowViewAppearance

        ''' <summary>
        ''' This overload takes no colour. Otherwise it stores the same find settings as the
        ''' overload below.
        ''' </summary>
        Public Sub New(tableKeyOrName As String, transparency As String, findColumnKeyOrName As String, findStringOperator As String, findValues As List(Of String), findCaseSensitive As String)
            MyBase.New(tableKeyOrName, transparency)

            Me.FindColumnKeyOrName = findColumnKeyOrName
            Me.FindStringOperator = findStringOperator
            Me.FindValues = findValues
            Me.FindCaseSensitive = findCaseSensitive
        End Sub

        Public Sub New(tableKeyOrName As String, color As Drawing.Color, transparency As String, findColumnKeyOrName As String, findStringOperator As String, findValues As List(Of String), findCaseSensitive As String)
            MyBase.New(tableKeyOrName, color, transparency)

            Me.FindColumnKeyOrName = findColumnKeyOrName
            Me.FindStringOperator = findStringOperator
            Me.FindValues = findValues
            Me.FindCaseSensitive = findCaseSensitive
        End Sub

        ''' <summary>
        ''' Column key or name to be searched for.
        ''' </summary>
        Public Property FindColumnKeyOrName As String
        ''' <summary>
        ''' Operator for the string comparison.
        ''' </summary>
        Public Property FindStringOperator As String
        ''' <summary>
        ''' Resolved string operator to apply on the column value for the string comparison.
        ''' </summary>
        Public ReadOnly Property FindStringOperatorResolved As StringOperator
            Get
                Return ResolveStringOperator(FindStringOperator)
            End Get
        End Property
        ''' <summary>
        ''' Search values to be compared.
        ''' </summary>
        Public Property FindValues As List(Of String)
        ''' <summary>
        ''' Case sensitive comparison
        ''' </summary>
        Public Property FindCaseSensitive As String
        ''' <summary>
        ''' Resolved boolean value whether the operation is case sensitive or not.
        ''' </summary>
        Public ReadOnly Property FindCaseSensitiveResolved As Boolean
            Get
                ' An empty or unresolvable FindCaseSensitive falls back to case-sensitive
                ' comparison.
                Return ResolveBoolean(FindCaseSensitive).GetValueOrDefault(True)
            End Get
        End Property

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                If Not MyBase.IsValid Then
                    Return False
                End If

                ' Resolve the operator once and reuse it for both checks below.
                Dim stringOperator As StringOperator = FindStringOperatorResolved

                ' An operator that resolves to Undefined makes the rule unusable, whatever values
                ' are given.
                If String.IsNullOrEmpty(FindColumnKeyOrName) OrElse
                    stringOperator = StringOperator.Undefined Then
                    Return False
                End If

                ' Every operator ResolveStringOperator gives needs at least one entry in FindValues.
                If False Then
                    Return True
                Else
                    If FindValues.Count = 0 Then
                        Return False
                    End If

                    Return True
                End If
            End Get
        End Property

    End Class

End Namespace
