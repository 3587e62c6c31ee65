Imports System.Collections.ObjectModel
Namespace Identification
    Public NotInheritable Class ClassificationCollection
        Inherits KeyedCollection(Of ClassificationKey, ClassificationBase)

        ''' <summary>
        ''' Each item is indexed by its own Key, and adding a second item with the same key throws
        ''' ArgumentException.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(ByVal item As ClassificationBase) As ClassificationKey
            Return item.Key
        End Function

        Public Sub New()
            MyBase.New
        End Sub

        Public Function AsReadOnly() As ClassificationReadOnlyCollection

            ' The wrapper does not copy the items, so later changes to this collection show
            ' through it.
            Return New ClassificationReadOnlyCollection(Me)
        End Function
    End Class

    Public Class ClassificationReadOnlyCollection
        Inherits ReadOnlyCollection(Of ClassificationBase)

        Public Sub New(ByVal source As System.Collections.Generic.IList(Of ClassificationBase))
            MyBase.New(source)
        End Sub
    End Class

    Public Structure GroupKey
        Implements IIdentificationKey
        Implements IComparable(Of GroupKey)


        Private key As Integer

        ''' <summary>
        ''' Initializes a new key based on an integer value
        ''' </summary>
        Public Sub New(ByVal key As Integer)
            Me.key = key
        End Sub

        ''' <summary>
        ''' Initializes a new key based on a string value
        ''' </summary>
        Public Sub New(ByVal id As String)
            ' Text that is not a number throws InvalidCastException, and decimal text is rounded,
            ' so "7.6" gives key 8.
            Me.key = CInt(id)
        End Sub


        ''' <summary>
        ''' Gets classification key
        ''' </summary>
        Public ReadOnly Property Value() As Integer Implements IIdentificationKey.Value
            Get
                Return Me.key
            End Get
        End Property

        ''' <summary>
        ''' Provides the string representation of this key (only given for conversion purpose). DO NOT COMPARE STRING REPRESENTATION OF IDENTIFICATION KEY BUT CONSIDER TYPED KEY
        ''' </summary>
        Public Overrides Function ToString() As String
            Return key.ToString()
        End Function

        ''' <summary>
        ''' Gets if the key is a valid key. A valid key is any integer greater than zero
        ''' </summary>
        Public ReadOnly Property IsValid() As Boolean Implements IIdentificationKey.IsValid
            Get
                ' Zero, which is also the default for this structure, and negative values are
                ' invalid.
                Return (Me.key > 0)
            End Get

        End Property

        Public Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
            ' The hash is the value itself, so keys that are equal also hash equal.
            Return Me.key
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean

            If obj Is Nothing Then
                Return False
            End If

            If TypeOf obj Is GroupKey Then
                Dim other As GroupKey = CType(obj, GroupKey)
                Return other.Value = Me.Value
            Else

                If TypeOf obj Is Integer Then

                    ' A boxed Integer with the same value also counts as equal, so a key of 5
                    ' equals 5.
                    Return CInt(obj) = Me.Value

                End If

                Return False
            End If

        End Function

        Public Overloads Shared Operator =(ByVal left As GroupKey, ByVal right As GroupKey) As Boolean
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            End If

            Return left.Equals(right)
        End Operator

        Public Overloads Shared Operator <>(ByVal left As GroupKey, ByVal right As GroupKey) As Boolean
            Return Not (left = right)
        End Operator

        Public Overloads Function Equals(ByVal obj As GroupKey) As Boolean

            Return Me.Value = obj.Value

        End Function

        Public Function CompareTo(ByVal other As GroupKey) As Integer Implements IComparable(Of GroupKey).CompareTo
            ' Keys sort by numeric value, so invalid keys come before valid ones.
            Return Me.key.CompareTo(other.key)
        End Function
    End Structure
End Namespace
