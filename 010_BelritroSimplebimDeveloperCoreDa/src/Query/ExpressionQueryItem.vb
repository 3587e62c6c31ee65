Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query
    ''' <summary>
    ''' Represents a query item with a free expression as value.
    ''' </summary>
    Public Class ExpressionQueryItem
        Inherits RowQueryItem

        ''' <summary>
        ''' Creates a new ExpressionQueryItem using the specified expression.
        ''' The expression is saved as one string.
        ''' </summary>
        ''' <param name="validation">The string that represents the expression.</param>
        <System.Diagnostics.DebuggerStepThrough>
        Public Sub New(ByVal validation As String)
            MyBase.New()
            ' Nothing is accepted and kept as is. Only the Expression property maps it to an empty
            ' string.
            Me._expression = validation
        End Sub

        ''' <summary>
        ''' The expression itself saved as one string.
        ''' </summary>
        Dim _expression As String

        ''' <summary>
        ''' Gets a value indicating whether an expression exists.
        ''' Returns true, if the expression is filled, returns false if the expression is null, empty or white space.
        ''' </summary>
        Public ReadOnly Property HasExpression As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                ' An expression of only blanks counts as absent here, although Expression still
                ' returns those blanks.
                Return Not String.IsNullOrWhiteSpace(Me._expression)
            End Get
        End Property

        ''' <summary>
        ''' Gets the expression as one String.
        ''' </summary>
        Public ReadOnly Property Expression As String
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                ' Callers get an empty string instead of Nothing. The field itself keeps Nothing
                ' for serialization, equality and Clone.
                If Me._expression IsNot Nothing Then
                    Return Me._expression
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Serializes the specific attributes to a stream.
        ''' UidCount               Type
        ''' SByte                   Byte            Fix. |0x3E|
        ''' String                  String          Expression
        ''' Byte                    Byte            Fix. |0xFF|
        ''' </summary>
        ''' <param name="section">The stream to write to.</param>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub AppendToStreamAsSubSection(ByVal section As StreamSectionWriter)
            With section
                ' 62 is the section type 0x3E from the layout above.
                Dim validationSection As New StreamSectionWriter(62, section)
                ' The raw field is written, not the Expression property, so a Nothing expression
                ' reaches WriteString as Nothing.
                validationSection.WriteString(Me._expression)
                validationSection.Close()
            End With
        End Sub

        ''' <summary>
        ''' Tests whether the specified query item object is of the same value.
        ''' </summary>
        ''' <param name="other">The query item object to test.</param>
        ''' <returns>True, if the object is identical, false otherwise.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Function EqualsInternal(ByVal other As QueryItemBase) As Boolean
            Dim equals As Boolean
            Dim q As ExpressionQueryItem

            If TypeOf other Is ExpressionQueryItem Then
                q = DirectCast(other, ExpressionQueryItem)
                ' The Visual Basic string = operator treats Nothing as equal to an empty string,
                ' so those two items compare equal. A blank-only expression does not equal an
                ' empty one.
                equals = Me._expression = q._expression
            Else
                equals = False
            End If

            Return equals
        End Function

        ''' <summary>
        ''' Creates an exact copy of this object.
        ''' </summary>
        ''' <returns>The copy of this object.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Overrides Function Clone() As QueryItemBase
            ' Strings are immutable, so sharing the reference keeps the copy independent. A
            ' Nothing expression stays Nothing.
            Return New ExpressionQueryItem(Me._expression)
        End Function

    End Class
End Namespace
