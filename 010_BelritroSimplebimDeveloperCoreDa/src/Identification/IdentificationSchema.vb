Namespace Identification

    ''' <summary>
    ''' Identification schema. Two identification schemas are compared by their key value.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("{SourceKey} = {Name}")> _
    Public NotInheritable Class IdentificationSchema
        Inherits IdentificationGroupBase
        Implements IComparable(Of IdentificationSchema)

        ''' <summary>
        ''' Creates a new instance of the <seealso cref="IdentificationSchema"/> class.
        ''' </summary>
        ''' <param name="sourceKey"></param>
        ''' <param name="name"></param>
        ''' <param name="semanticLevel"></param>
        ''' <param name="sourceReference"></param>
        ''' <param name="definitionReferenceBase"></param>
        Friend Sub New(ByVal sourceKey As String,
                       ByVal name As String,
                       ByVal semanticLevel As SemanticLevel,
                       ByVal sourceReference As Uri,
                       ByVal definitionReferenceBase As Uri)
            MyBase.New(sourceKey, name, semanticLevel, sourceReference, definitionReferenceBase)
        End Sub

        ''' <summary>
        ''' Creates a new instance of the <seealso cref="IdentificationSchema"/> class.
        ''' </summary>
        ''' <param name="keyValue"></param>
        ''' <param name="sourceKey"></param>
        ''' <param name="name"></param>
        ''' <param name="semanticLevel"></param>
        ''' <param name="sourceReference"></param>
        ''' <param name="definitionReferenceBase"></param>
        Friend Sub New(ByVal keyValue As Integer,
                       ByVal sourceKey As String,
                       ByVal name As String,
                       ByVal semanticLevel As SemanticLevel,
                       ByVal sourceReference As Uri,
                       ByVal definitionReferenceBase As Uri)
            MyBase.New(keyValue, sourceKey, name, semanticLevel, sourceReference, definitionReferenceBase)
        End Sub

        ''' <summary>
        ''' Provides the key value.
        ''' </summary>
        Public Shadows ReadOnly Property Key As IdentificationSchemaKey
            Get
                ' A new key is built from the base integer on every read.
                Return New IdentificationSchemaKey(MyBase.Key)
            End Get
        End Property

        ''' <summary>The key value, as the schema collection registers the schema under it.</summary>
        Friend ReadOnly Property IdentificationSchemaId As Integer
            Get
                Return MyBase.Key
            End Get
        End Property

        ''' <summary>Sets the key value the schema collection gives the schema.</summary>
        Friend Sub SetIds(ByVal keyValue As Integer)
            MyBase.Key = keyValue
        End Sub

        Public Shared Operator =(left As IdentificationSchema, right As IdentificationSchema) As Boolean

            ' Is Nothing is used here instead of =, which would call this operator again. Two
            ' Nothing operands are equal.
            If left Is Nothing Then Return right Is Nothing
            Return left.Equals(right)

        End Operator

        Public Shared Operator <>(left As IdentificationSchema, right As IdentificationSchema) As Boolean

            Return Not (left = right)

        End Operator

        ''' <summary>
        ''' Returns false when schemas have different key values.
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <returns></returns>
        Public Overrides Function Equals(obj As Object) As Boolean

            ' Nothing or any other type returns False.
            If Not TypeOf obj Is IdentificationSchema Then Return False
            ' Only the integer keys are compared. Two schemas with the same key are equal even
            ' when their names or source keys differ.
            Return MyBase.Key.Equals(DirectCast(obj, IdentificationGroupBase).Key)

        End Function

        Public Overloads Function Equals(obj As IdentificationSchema) As Boolean

            ' A Nothing argument is unequal rather than an error.
            If obj Is Nothing Then Return False
            Return Key = obj.Key

        End Function

        Public Function CompareTo(other As IdentificationSchema) As Integer Implements IComparable(Of IdentificationSchema).CompareTo

            ' Orders ascending by integer key. For example, key 3 against 7 gives a negative
            ' result, and a schema still at -1 sorts first. other must not be Nothing, or reading
            ' its Key throws.
            Return MyBase.Key.CompareTo(DirectCast(other, IdentificationGroupBase).Key)

        End Function

    End Class
End Namespace
