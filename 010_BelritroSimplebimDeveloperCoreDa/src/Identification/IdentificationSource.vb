Imports System.Diagnostics

Namespace Identification
    ''' <summary>
    ''' Identity and ordering come only from the base key value. Name and the references do not take
    ''' part.
    ''' </summary>
    <DebuggerDisplay("{SourceKey} = {Name}")>
    Public NotInheritable Class IdentificationSource
        Inherits IdentificationGroupBase
        Implements IComparable(Of IdentificationSource)

        Friend Sub New(sourceKey As String, name As String, semanticLevel As SemanticLevel, sourceReference As Uri, definitionReferenceBase As Uri)
            MyBase.New(sourceKey, name, semanticLevel, sourceReference, definitionReferenceBase)
        End Sub

        Friend Sub New(keyValue As Integer, sourceKey As String, name As String, semanticLevel As SemanticLevel, sourceReference As Uri, definitionReferenceBase As Uri)
            MyBase.New(keyValue, sourceKey, name, semanticLevel, sourceReference, definitionReferenceBase)
        End Sub

        Public ReadOnly Property Key As IdentificationSourceKey
            Get
                ' A new key is built from the base key value on every read.
                Return New IdentificationSourceKey(MyBase.Key)
            End Get
        End Property

        ''' <summary>The key value the source collection registers the source under.</summary>
        Friend Property SourceKeyIndex As Integer
            Get
                Return MyBase.Key
            End Get
            Set(value As Integer)
                MyBase.Key = value
            End Set
        End Property

        Public Overloads Shared Operator =(left As IdentificationSource, right As IdentificationSource) As Boolean
            ' Nothing equals only Nothing, and the check runs before any member is called.
            If left Is Nothing Then
                Return right Is Nothing
            Else
                Return left.Equals(right)
            End If
        End Operator

        Public Overloads Shared Operator <>(left As IdentificationSource, right As IdentificationSource) As Boolean
            Return Not left = right
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            ' Nothing or any other type gives False.
            Return If(TypeOf obj Is IdentificationSource, MyBase.Key.Equals(CType(obj, IdentificationSource).Key.Value), False)
        End Function

        Public Overloads Function Equals(obj As IdentificationSource) As Boolean
            ' Compares through the IdentificationSourceKey equality operator.
            Return If(obj Is Nothing, False, Me.Key = obj.Key)
        End Function

        Public Function CompareTo(other As IdentificationSource) As Integer Implements IComparable(Of IdentificationSource).CompareTo
            ' other must not be Nothing, because its key is read directly.
            Return MyBase.Key.CompareTo(other.Key.Value)
        End Function
    End Class
End Namespace
