Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace TemplateItem

    ''' <summary>
    ''' Class with substitution items list for the templating purposes.
    ''' </summary>
    ''' <remarks>
    ''' A substitution item lists have corresponding substitution keys which can
    ''' be used for the computing dynamic values in the templates. They work as 
    ''' named lists for each particular Samples API implementation.
    ''' </remarks>
    Public Class SubstitutionList
        Inherits TemplateItemBase

        Public Sub New(name As String, items As List(Of String))

            Me.Name = name
            Me.Items = items

            ' A null list becomes empty, so Items is never Nothing. Otherwise a new list without
            ' duplicates is stored, so later changes to the caller's list do not affect it;
            ' {"a","b","a"} keeps one "a".
            If Me.Items Is Nothing Then
                Me.Items = New List(Of String)
            Else
                Me.Items = Me.Items.Distinct.ToList
            End If

        End Sub

        ''' <summary>
        ''' Internal name of the substitution list.
        ''' </summary>
        Public ReadOnly Property Name As String

        ''' <summary>
        ''' List of substitution items.
        ''' </summary>
        Public ReadOnly Property Items As List(Of String)

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                If String.IsNullOrEmpty(Name) Then
                    Return False
                End If

                ' Any nonzero count is valid; a list with no items is not.
                If Items.Count Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

    End Class

End Namespace
