Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Namespace Identification

    ''' <summary>
    ''' Collection of classification definitions indexed by the classification key.
    ''' </summary>
    Public NotInheritable Class ClassificationCollection
        Inherits ChainedKeyedCollection(Of ClassificationKey, ClassificationBase)

        ''' <summary>
        ''' Initializes a new <see cref="ClassificationCollection"/>.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        <MethodImpl(MethodImplOptions.AggressiveInlining)> _
        Protected Overrides Function GetKeyForItem(ByVal item As ClassificationBase) As ClassificationKey
            Return item.Key
        End Function

        ''' <summary>
        ''' Returns a read-only wrapper for the current collection.
        ''' </summary>
        ''' <returns>
        ''' A read-only <see cref="ClassificationReadOnlyCollection"/> that wraps the current 
        ''' <see cref="ClassificationCollection"/>.
        ''' </returns>
        <MethodImpl(MethodImplOptions.AggressiveInlining)> _
        Public Overloads Function AsReadOnly() As ClassificationReadOnlyCollection
            Return New ClassificationReadOnlyCollection(Me)
        End Function

    End Class

    ''' <summary>
    ''' Represents the key of a classification definition.
    ''' </summary>
    Public Structure ClassificationKey
        Implements IComparable(Of ClassificationKey)

        Private m_Value As Integer

        Public Sub New(ByVal key As Integer)
            ' Any integer is accepted here, including zero and negatives; callers check IsValid
            ' when they need a usable key.
            m_Value = key
        End Sub

        ''' <summary>
        ''' Returns the Key.
        ''' </summary>
        ''' <returns>
        ''' The <see cref="Integer"/> representing the key of the classification.
        ''' </returns>
        Public ReadOnly Property Value() As Integer
            <MethodImpl(MethodImplOptions.AggressiveInlining)> _
            Get
                Return m_Value
            End Get
        End Property


        ''' <summary>
        ''' Determines whether the specified <see cref="ClassificationKey" /> is valid.
        ''' </summary>
        ''' <value><c>true</c> if the <see cref="ClassificationKey" /> is valid.; otherwise, <c>false</c>.</value>
        Public ReadOnly Property IsValid() As Boolean
            <MethodImpl(MethodImplOptions.AggressiveInlining)> _
            Get
                ' Zero and negative values count as invalid, so a default ClassificationKey (value
                ' 0) is never valid.
                Return m_Value > 0
            End Get
        End Property

        <MethodImpl(MethodImplOptions.AggressiveInlining)> _
        Public Overrides Function GetHashCode() As Integer
            ' Equal keys always share a value, so using the value as the hash keeps hashing
            ' consistent with Equals. Key 42 hashes to 42.
            Return m_Value
        End Function

        <MethodImpl(MethodImplOptions.AggressiveInlining)> _
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If

            If TypeOf obj Is ClassificationKey Then
                Dim other = DirectCast(obj, ClassificationKey)

                Return other.Value = Me.Value
                
            ElseIf TypeOf obj Is Integer Then
                ' A boxed Integer with the same value also counts as equal: New
                ' ClassificationKey(5).Equals(5) is True. The reverse call, 5.Equals(key), is
                ' False.
                Return DirectCast(obj, Integer) = Me.Value
            End If

            Return False
        End Function

        ''' <summary>
        ''' Implements the operator ==.
        ''' </summary>
        ''' <param name="left">The left hand parameter.</param>
        ''' <param name="right">The right hand parameter.</param>
        ''' <returns>
        ''' The result of the operator.
        ''' </returns>
        <MethodImpl(MethodImplOptions.AggressiveInlining)> _
        Public Shared Operator =(ByVal left As ClassificationKey, ByVal right As ClassificationKey) As Boolean
            ' This binds to the typed Equals(ClassificationKey) overload, so the comparison does
            ' not box.
            Return left.Equals(right)
        End Operator

        Public Shared Operator <>(ByVal left As ClassificationKey, ByVal right As ClassificationKey) As Boolean
            ' Defined through = so the two operators always give opposite results.
            Return Not left = right
        End Operator

        <MethodImpl(MethodImplOptions.AggressiveInlining)> _
        Public Overloads Function Equals(ByVal obj As ClassificationKey) As Boolean
            Return Me.Value = obj.Value
        End Function

        <MethodImpl(MethodImplOptions.AggressiveInlining)> _
        Public Overrides Function ToString() As String
            Return m_Value.ToString()
        End Function

        <MethodImpl(MethodImplOptions.AggressiveInlining)> _
        Public Function CompareTo(ByVal other As ClassificationKey) As Integer Implements IComparable(Of ClassificationKey).CompareTo
            ' Ordering follows plain numeric order of the values, so -1 sorts before 0, and 0
            ' before 3.
            Return Me.m_Value.CompareTo(other.m_Value)
        End Function

    End Structure

End Namespace
