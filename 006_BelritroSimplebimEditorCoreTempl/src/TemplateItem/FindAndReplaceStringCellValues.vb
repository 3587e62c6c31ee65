' Describes a find-and-replace item over string cell values. It adds a replacement value and a
' within-string flag to the find settings inherited from FindStringCellValuesBase. The replace
' operator is derived from that flag and the resolved find operator, and validity builds on the
' base checks.
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace TemplateItem

    Public Class FindAndReplaceStringCellValues
        Inherits FindStringCellValuesBase

        ''' <summary>
        ''' The find arguments pass straight to the base constructor. Only the two replace settings
        ''' are stored here.
        ''' </summary>
        Public Sub New(target As SetCellValueTarget, targetKeyOrName As String, columnKeyOrName As String, stringOperator As String, findValues As List(Of String), replaceValue As String, caseSensitive As String, replaceWithinString As Boolean, beforeOrAfterCopy As BeforeOrAfter)
            MyBase.New(target, targetKeyOrName, columnKeyOrName, stringOperator, findValues, caseSensitive, beforeOrAfterCopy)

            Me.ReplaceValue = replaceValue
            Me.ReplaceWithinString = replaceWithinString

        End Sub

        Public Property ReplaceValue As String

        Public Property ReplaceWithinString As Boolean

        ''' <summary>
        ''' Without ReplaceWithinString, the whole cell value is replaced whatever the find
        ''' operator. The find operator is resolved again on each read, so the result follows later
        ''' changes to FindStringOperator or ReplaceWithinString.
        ''' </summary>
        Public ReadOnly Property ReplaceStringOperatorResolved As ReplaceCellValueStringOperator
            Get
                If Me.ReplaceWithinString Then
                    Dim resolvedOperator As StringOperator = Me.FindStringOperatorResolved

                    ' StartsWith and EndsWith keep their anchor. Every other operator, Equals
                    ' included, replaces anywhere within the string.
                    If True Then
                        Select Case resolvedOperator
                            Case StringOperator.StartsWith
                                Return ReplaceCellValueStringOperator.ReplaceStartWithin
                            Case StringOperator.EndsWith
                                Return ReplaceCellValueStringOperator.ReplaceEndWithin
                            Case Else
                                Return ReplaceCellValueStringOperator.ReplaceWithin
                        End Select
                    End If

                Else
                    Return ReplaceCellValueStringOperator.ReplaceWhole
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                If Not MyBase.IsValid Then
                    Return False
                Else
                    ' Rejects only when there is nothing to find and nothing to put in. The base
                    ' lets Equals run with no find values, so an Equals item with an empty list
                    ' still passes when ReplaceValue is non-empty.
                    If Me.FindValues.Count = 0 AndAlso String.IsNullOrEmpty(Me.ReplaceValue) Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End Get
        End Property


    End Class
End Namespace
