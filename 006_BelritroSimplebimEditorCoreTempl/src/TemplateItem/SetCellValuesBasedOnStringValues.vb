Namespace TemplateItem

    ''' <summary>
    ''' Action class for setting cell values.
    ''' </summary>
    ''' <remarks>
    ''' Targeted cells will be selected by the provided find string values classes.
    ''' Only cells that meet all query criteria will be affected.
    ''' </remarks>
    Public Class SetCellValuesBasedOnStringValues
        Inherits FindStringCellValuesBase

        Public Sub New(
                       ByVal target As SetCellValueTarget, targetKeyOrName As String,
                       findColumnKeyOrName As String, findStringOperator As String, findValues As List(Of String), findCaseSensitive As String,
                       beforeOrAfterCopy As BeforeOrAfter,
                       setColumnKeyOrName As String, setValueString As String, setValueBoolean As Boolean?, setValueInteger As Integer?, setValueDouble As Double?)

            ' The base keeps the target and find settings; this class adds only the column and
            ' value to set.
            MyBase.New(target, targetKeyOrName, findColumnKeyOrName, findStringOperator, findValues, findCaseSensitive, beforeOrAfterCopy)

            Me.SetColumnKeyOrName = setColumnKeyOrName
            ' All typed candidates go into one CellValue, and any of them may be Nothing. The
            ' fifth slot is always Nothing here.
            Me.SetValue = New CellValue(setValueString, setValueBoolean, setValueInteger, setValueDouble, Nothing)
        End Sub

        ''' <summary>
        ''' The engine calls these after it changes Target. The find operator, case and values resolve
        ''' when read (the *Resolved properties) and the value is made in the constructor, so nothing
        ''' depends on the target here.
        ''' </summary>
        Public Sub InitTargetDependent()
        End Sub
        Public Sub ResolveValues()
        End Sub

        ''' <summary>
        ''' Name or key of the column where the value will be set.
        ''' </summary>
        Public Property SetColumnKeyOrName As String
        ''' <summary>
        ''' Value to be set for the targeted cells.
        ''' </summary>
        Public Property SetValue As CellValue

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                If Not MyBase.IsValid Then
                    Return False
                End If

                If String.IsNullOrEmpty(FindColumnKeyOrName) Then
                    Return False
                End If

                If String.IsNullOrEmpty(SetColumnKeyOrName) Then
                    Return False
                End If

                ' TargetKeyOrName must contain non-whitespace text. A name made only of spaces
                ' makes the rule invalid even though it passes an emptiness check.
                If Not String.IsNullOrWhiteSpace(TargetKeyOrName) AndAlso Not String.IsNullOrWhiteSpace(SetColumnKeyOrName) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

    End Class


End Namespace
