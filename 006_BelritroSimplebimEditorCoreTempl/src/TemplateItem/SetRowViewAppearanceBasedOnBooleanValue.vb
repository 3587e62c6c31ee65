Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace TemplateItem

    ''' <summary>
    ''' Filter class for checking RowView values.
    ''' </summary>
    Public Class SetRowViewAppearanceBasedOnBooleanValue
        Inherits SetRowViewAppearance

        ''' <summary>
        ''' Column key or name to be searched for.
        ''' </summary>
        Public Property FindColumnKeyOrName As String
        ''' <summary>
        ''' Search value to be compared.
        ''' </summary>
        Public Property FindValue As String
        ''' <summary>
        ''' Resolved logical value to be searched for. Values will be compared with equal.
        ''' </summary>
        Public ReadOnly Property FindValueResolved As LogicalType
            Get
                ' When FindValue cannot be resolved, the result is Undefined rather than an error.
                ' IsValid only tests that the raw FindValue text is non-empty, not that it
                ' resolves.
                Return ResolveLogical(FindValue).GetValueOrDefault(LogicalType.Undefined)
            End Get
        End Property

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                If Not MyBase.IsValid Then
                    Return False
                End If

                ' Both the column and the raw search text are required, and the base rule must
                ' already pass.
                If String.IsNullOrEmpty(FindColumnKeyOrName) Or String.IsNullOrEmpty(FindValue) Then
                    Return False
                End If


                Return True
            End Get
        End Property


        Public Sub New(tableKeyOrName As String, transparency As String, findColumnKeyOrName As String, findValue As String)
            MyBase.New(tableKeyOrName, transparency)
            Me.FindColumnKeyOrName = findColumnKeyOrName
            Me.FindValue = findValue
        End Sub

        Public Sub New(tableKeyOrName As String, color As Drawing.Color, transparency As String, findColumnKeyOrName As String, findValue As String)
            MyBase.New(tableKeyOrName, color, transparency)
            Me.FindColumnKeyOrName = findColumnKeyOrName
            Me.FindValue = findValue
        End Sub
    End Class

End Namespace
