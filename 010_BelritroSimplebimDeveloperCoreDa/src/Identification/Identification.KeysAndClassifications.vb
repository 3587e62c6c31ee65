Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube.Description
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Application.SignatureProvider
Imports jalroNia.Core.Math
Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.Decimator
Imports System.Collections.ObjectModel

Namespace Identification

#Region "Grains"

    ' Identification Keys (Entity Class Grains) ---------------------------------

    ''' <summary>
    ''' Řádkový identifikační klíč parametru.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Structure RowKey
        Implements IComparable(Of RowKey)

        ''' <summary> Constructor </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal key As Integer)
            ' Any integer is accepted, including zero and negatives; IsValid is where the range is
            ' checked.
            _Value = key
        End Sub

        ' Private Variables -------------------------------------------------

        Private _Value As Integer

        ' Public Properties -------------------------------------------------

        ''' <summary> Hodota klíče </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Value() As Integer
            Get
                Return Me._Value
            End Get
        End Property

        ''' <summary> Platnost klíče </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsValid() As Boolean
            Get
                ' Zero and negative values are invalid, which includes a default-initialised key
                ' whose value is 0.
                Return Me._Value > 0
            End Get
        End Property

        ' Public Functions --------------------------------------------------

        ''' <summary> Vrací hodnotu ve formě stringu </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Return Me._Value.ToString()
        End Function

        ' Equals method
        ' -- calls type-safe method

        ''' <summary> Base-Object equals method </summary>
        ''' <param name="obj">Other object</param>
        ''' <returns>True if objects are equal</returns>
        ''' <remarks></remarks>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then Return False
            If TypeOf obj Is RowKey Then
                Return Me.Equals(DirectCast(obj, RowKey))
            ElseIf TypeOf obj Is Integer Then
                ' A boxed Integer with the same value counts as equal, so a key can be matched
                ' against a plain number stored as Object. Other numeric types such as Long or
                ' Short fall through to False even when their value is the same.
                Return Me.Value = DirectCast(obj, Integer)
            Else
                Return False
            End If
        End Function

        ' Type-Safe Equals method

        ''' <summary> Strong type equals method </summary>
        ''' <param name="obj">Other object</param>
        ''' <returns>True if objects are equal</returns>
        ''' <remarks></remarks>
        Public Overloads Function Equals(ByVal obj As RowKey) As Boolean
            Return Me.Value = obj.Value
        End Function

        ' Equality operators
        ' -- they rely on the Equals method

        ''' <summary> Equality operator </summary>
        ''' <param name="left"></param>
        ''' <param name="right"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Operator =(ByVal left As RowKey, ByVal right As RowKey) As Boolean
            If CObj(left) Is Nothing Then Return CObj(right) Is Nothing
            ' Equality depends only on Value, so two keys built from the same integer are
            ' interchangeable.
            Return left.Equals(right)
        End Operator

        ''' <summary> Inequality operator </summary>
        ''' <param name="left"></param>
        ''' <param name="right"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Operator <>(ByVal left As RowKey, ByVal right As RowKey) As Boolean
            ' Defined through = so the two operators can never disagree.
            Return Not (left = right)
        End Operator

        ' GetHashCode method

        ''' <summary> Base-Object hash code </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetHashCode() As Integer
            ' Returning the value keeps equal keys on equal hashes, and gives the same hash as the
            ' bare Integer, which Equals also accepts. Since _Value is only written in the
            ' constructor, the hash cannot change while the key sits in a dictionary or set.
            Return Me._Value
        End Function

        Public Function CompareTo(ByVal other As RowKey) As Integer Implements IComparable(Of RowKey).CompareTo
            ' Int32.CompareTo is used rather than subtracting the two values, so extremes such as
            ' Integer.MinValue against a positive value cannot overflow; keys 5 and 9 give a
            ' negative result.
            Return _Value.CompareTo(other._Value)
        End Function

    End Structure

    ''' <summary>
    ''' Integer key of a model, with the same equality, hashing, validity and ordering rules as
    ''' RowKey.
    ''' </summary>
    Public Structure ModelKey
        Implements IComparable(Of ModelKey)

        ''' <summary> Constructor </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal key As Integer)
            _Value = key
        End Sub

        ' Private Variables -------------------------------------------------

        Private _Value As Integer

        ' Public Properties -------------------------------------------------

        ''' <summary> Hodota klíče </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Value() As Integer
            Get
                Return Me._Value
            End Get
        End Property

        ''' <summary> Platnost klíče </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsValid() As Boolean
            Get
                ' Zero and negative values are invalid, which includes the default key with value
                ' 0.
                Return Me._Value > 0
            End Get
        End Property

        ' Public Functions --------------------------------------------------

        ' =
        ' Equality operator
        ' -- relies on the Equals method

        ''' <summary> Equality operator </summary>
        ''' <param name="left"></param>
        ''' <param name="right"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Operator =(ByVal left As ModelKey, ByVal right As ModelKey) As Boolean
            ' Same result as the two-line form in RowKey: the comparison ends in the typed Equals.
            If CObj(left) Is Nothing Then Return CObj(right) Is Nothing Else Return left.Equals(right)
        End Operator


        ' <>
        ' Inequality operator
        ' -- relies on the Equals method

        ''' <summary> Inequality operator </summary>
        ''' <param name="left"></param>
        ''' <param name="right"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Operator <>(ByVal left As ModelKey, ByVal right As ModelKey) As Boolean
            Return Not (left = right)
        End Operator

        ' Equals
        ' -- calls type-safe method

        ''' <summary> Base-Object equals method </summary>
        ''' <param name="obj">Other object</param>
        ''' <returns>True if objects are equal</returns>
        ''' <remarks></remarks>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then Return False
            If TypeOf obj Is ModelKey Then
                Return Me.Equals(DirectCast(obj, ModelKey))
            ElseIf TypeOf obj Is Integer Then
                ' Matches a boxed Integer of the same value; other numeric types give False.
                Return Me.Value = DirectCast(obj, Integer)
            Else
                Return False
            End If
        End Function

        ' Type-Safe Equals method

        ''' <summary> Strong type equals method </summary>
        ''' <param name="obj">Other object</param>
        ''' <returns>True if objects are equal</returns>
        ''' <remarks></remarks>
        Public Overloads Function Equals(ByVal obj As ModelKey) As Boolean
            Return Me.Value = obj.Value
        End Function

        ' GetHashCode method 

        ''' <summary> Base-Object hash code </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetHashCode() As Integer
            ' Same value as the bare Integer, so keys and integers that compare equal also hash
            ' alike.
            Return Me._Value
        End Function

        ''' <summary> Vrací hodnotu ve formě stringu </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Return Me._Value.ToString()
        End Function

        Public Function CompareTo(ByVal other As ModelKey) As Integer Implements IComparable(Of ModelKey).CompareTo
            ' Uses Int32.CompareTo, so extreme values cannot overflow as a subtraction would.
            Return _Value.CompareTo(other._Value)
        End Function

    End Structure

    ''' <summary>
    ''' Integer key of a single reference geometry item, exposed through IIdentificationKey. It
    ''' compares equal to keys and integers of the same value.
    ''' </summary>
    Public Structure ReferenceGeometryItemKey
        Implements IIdentificationKey

        ''' <summary> Constructor </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal key As Integer)
            _Value = key
        End Sub

        ' Private Variables -------------------------------------------------

        Private _Value As Integer

        ' Public Properties -------------------------------------------------

        ''' <summary> Hodota klíče </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Value() As Integer Implements IIdentificationKey.Value
            Get
                Return Me._Value
            End Get
        End Property

        ''' <summary> Platnost klíče </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsValid() As Boolean Implements IIdentificationKey.IsValid
            Get
                ' A value of 0, which is also the default, counts as invalid.
                Return Me._Value > 0
            End Get
        End Property

        ' Public Functions --------------------------------------------------

        ' GetHashCode method

        ''' <summary> Base-Object hash code </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
            ' Hash equals the value, consistent with Equals.
            Return Me._Value
        End Function

        ' Equals
        ' -- calls type-safe method

        ''' <summary> Base-Object equals method </summary>
        ''' <param name="obj">Other object</param>
        ''' <returns>True if objects are equal</returns>
        ''' <remarks></remarks>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then Return False
            If TypeOf obj Is ReferenceGeometryItemKey Then
                Return Me.Equals(DirectCast(obj, ReferenceGeometryItemKey))
            ElseIf TypeOf obj Is Integer Then
                ' A boxed Integer of the same value compares equal.
                Return Me.Value = DirectCast(obj, Integer)
            Else
                Return False
            End If
        End Function

        ' Type-Safe Equals method

        ''' <summary> Strong type equals method </summary>
        ''' <param name="obj">Other object</param>
        ''' <returns>True if objects are equal</returns>
        ''' <remarks></remarks>
        Public Overloads Function Equals(ByVal obj As ReferenceGeometryItemKey) As Boolean
            Return Me.Value = obj.Value
        End Function

        ' Equality operators

        ''' <summary> Equality operator </summary>
        ''' <param name="left"></param>
        ''' <param name="right"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Operator =(ByVal left As ReferenceGeometryItemKey, ByVal right As ReferenceGeometryItemKey) As Boolean
            If CObj(left) Is Nothing Then Return CObj(right) Is Nothing
            Return left.Equals(right)
        End Operator

        ''' <summary> Inequality operator </summary>
        ''' <param name="left"></param>
        ''' <param name="right"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Operator <>(ByVal left As ReferenceGeometryItemKey, ByVal right As ReferenceGeometryItemKey) As Boolean
            Return Not (left = right)
        End Operator

        ''' <summary> Vrací hodnotu ve formě stringu </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Return Me._Value.ToString()
        End Function

    End Structure

    ''' <summary>
    ''' Integer key of a reference geometry, comparable for sorting and exposed through
    ''' IIdentificationKey.
    ''' </summary>
    Public Structure ReferenceGeometryKey
        Implements IIdentificationKey, IComparable(Of ReferenceGeometryKey)

        ''' <summary> Constructor </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal key As Integer)
            _Value = key
        End Sub

        ' Private Variables -------------------------------------------------

        Private _Value As Integer

        ' Public Properties -------------------------------------------------

        ''' <summary> Hodota klíče </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Value() As Integer Implements IIdentificationKey.Value
            Get
                Return Me._Value
            End Get
        End Property

        ''' <summary> Platnost klíče </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsValid() As Boolean Implements IIdentificationKey.IsValid
            Get
                ' A value of 0, which is also the default, counts as invalid.
                Return Me._Value > 0
            End Get
        End Property

        ' Public Methods -----------------------------------

        ' GetHashCode method

        ''' <summary> Base-Object hash code </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
            Return Me._Value
        End Function

        ' Equals
        ' -- calls type-safe method

        ''' <summary> Base-Object equals method </summary>
        ''' <param name="obj">Other object</param>
        ''' <returns>True if objects are equal</returns>
        ''' <remarks></remarks>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then Return False
            If TypeOf obj Is ReferenceGeometryKey Then
                Return Me.Equals(DirectCast(obj, ReferenceGeometryKey))
            ElseIf TypeOf obj Is Integer Then
                ' A boxed Integer of the same value compares equal.
                Return Me.Value = DirectCast(obj, Integer)
            Else
                Return False
            End If
        End Function

        ' Type-Safe Equals method

        ''' <summary> Strong type equals method </summary>
        ''' <param name="obj">Other object</param>
        ''' <returns>True if objects are equal</returns>
        ''' <remarks></remarks>
        Public Overloads Function Equals(ByVal obj As ReferenceGeometryKey) As Boolean
            Return Me.Value = obj.Value
        End Function

        ' Equality operators

        ''' <summary> Equality operator </summary>
        ''' <param name="left"></param>
        ''' <param name="right"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Operator =(ByVal left As ReferenceGeometryKey, ByVal right As ReferenceGeometryKey) As Boolean
            If CObj(left) Is Nothing Then Return CObj(right) Is Nothing
            Return left.Equals(right)
        End Operator

        ''' <summary> Inequality operator </summary>
        ''' <param name="left"></param>
        ''' <param name="right"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Operator <>(ByVal left As ReferenceGeometryKey, ByVal right As ReferenceGeometryKey) As Boolean
            Return Not (left = right)
        End Operator

        ''' <summary> Vrací hodnotu ve formě stringu </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Return Me._Value.ToString()
        End Function

        Public Function CompareTo(ByVal other As ReferenceGeometryKey) As Integer Implements IComparable(Of ReferenceGeometryKey).CompareTo
            ' Orders by value using Int32.CompareTo, which cannot overflow.
            Return _Value.CompareTo(other._Value)
        End Function
    End Structure

    ' Identities (Entity Class Atoms) --------------------------------------------

    ''' <summary> Identificační data entity (třídy) </summary>
    ''' <remarks></remarks>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public NotInheritable Class NamedIdentity
        Inherits IdentityBase


        ' Constructors --------------------------------------------------------

        Friend Sub New(ByVal sourceKey As String, ByVal name As String, ByVal description As String)
            ' Friend constructor, so only code in this assembly creates identities; all stored
            ' state lives in IdentityBase.
            MyBase.New(sourceKey, name, description)
        End Sub

        ' Friend Methods ------------------------------------------------------

        Friend Shadows Sub Update(ByVal name As String, ByVal description As String)
            ' Shadows rather than Overrides: a call made through an IdentityBase reference binds
            ' to the base Update directly, and this one only forwards to it unchanged.
            MyBase.Update(name, description)
        End Sub

        ' Overrides Methods ------------------------------------------------


    End Class

    ' Collections ------------------------------------------------------------

    ' Read Only ------------------------------------------------------

    Public NotInheritable Class ReadonlyIdentityCollection
        Inherits ReadOnlyCollection(Of IdentityBase)

        ' Constructors ---------------------------------------------------  

        Friend Sub New(ByVal list As IList(Of IdentityBase))
            ' ReadOnlyCollection wraps the given list without copying it, so later changes to that
            ' list show through this collection, while callers cannot change it themselves.
            MyBase.New(list)
        End Sub

    End Class

#End Region ' Grains and Atoms

#Region "Classifications"

    ''' <summary> Core Classification Class </summary>
    ''' <seealso cref="ClassificationBase"></seealso>
    ''' <remarks>For describing DataCube object.</remarks>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class NamedClassification
        Inherits ClassificationBase

        ''' <summary> Core Classification Class Constructor </summary>
        ''' <param name="key">Key</param>
        ''' <param name="name">Name</param>
        ''' <param name="description">Description</param>
        ''' <param name="parent">Classification Parent</param>
        ''' <param name="cube">DataCube parent</param>
        ''' <remarks>For describing DataCube object.</remarks>
        Friend Sub New(key As String, name As String, description As String, parent As ClassificationBase, ByVal cube As Cube)
            MyBase.New(key, name, description, cube)
        End Sub


        ''' <summary> Core Classification Class Constructor </summary>
        ''' <param name="key">Key</param>
        ''' <param name="name">Name</param>
        ''' <param name="description">Description</param>
        ''' <param name="cube">DataCube parent</param>
        ''' <remarks>For describing DataCube object.</remarks>
        Friend Sub New(key As String, name As String, description As String, ByVal cube As Cube)
            ' Key, name and description go to ClassificationBase together with the owning cube.
            MyBase.New(key, name, description, cube)
        End Sub

        ''' <summary> Destructor method </summary>
        Protected Overrides Sub DisposeChild()
        End Sub

    End Class

    ''' <summary>
    ''' Core classification system class
    ''' </summary>
    ''' <remarks></remarks>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class NamedClassificationSystem
        Inherits NamedClassification

        ' Constructors ----------------------------------------------------

        Friend Sub New(ByVal key As String, ByVal name As String, ByVal description As String, ByVal cube As Cube)
            ' A classification system is built the same way as a plain named classification and is
            ' told apart only by its type.
            MyBase.New(key, name, description, cube)
        End Sub

    End Class

#End Region

#Region "Identification Classes"

    ''' <summary>
    ''' Identifikační údaje entity (re-using the Classification System to any distinct entity needing identification of semantic nature).
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public Class SemanticClassification
        Inherits ClassificationBase

        ' Properties ----------------------------------------------------------

        ''' <summary> Zdrojový systém </summary>
        Public ReadOnly Property Source() As IdentificationSource
            Get
                ' Can be Nothing until SetSource is called, and again after disposal.
                Return _Source
            End Get
        End Property


        ''' <summary>
        ''' Replaces the source for all later reads; DefinitionReference reads Source again on every
        ''' call, so a new source changes the link it builds.
        ''' </summary>
        Friend Sub SetSource(newSource As IdentificationSource)
            _Source = newSource
        End Sub


        ''' <summary> Definice entity </summary>
        Friend ReadOnly Property Definition() As String
            Get
                ' Friend, so outside the assembly the definition is reached only through
                ' DefinitionReference.
                Return Me.MachineInterpretableReference
            End Get
        End Property


        ''' <summary> Reference na definici </summary>
        Public ReadOnly Property DefinitionReference() As Uri
            Get
                ' An empty or null Definition never throws here; it falls back to the fixed
                ' resource address for unknown keywords.
                If String.IsNullOrEmpty(Definition) Then
                    Return New Uri(My.Resources.Ids.UnknownKeywordReference)
                ElseIf Me.Source.DefinitionReferenceBase IsNot Nothing Then
                    ' The base is joined to Definition as plain text with no separator added, so
                    ' the base must already end with one: a base ending in "/" plus "Wall" gives
                    ' that base followed directly by "Wall". When Definition is non-empty, Source
                    ' must be set, because Source is read without a check here.
                    Return New Uri(Me.Source.DefinitionReferenceBase.ToString() & Definition)
                Else
                    ' With no base, Definition alone must be an absolute URI, or the Uri
                    ' constructor throws UriFormatException.
                    Return New Uri(Definition)
                End If
            End Get
        End Property

        ' Overrides Methods ------------------------------------------------

        Protected Overrides Sub DisposeChild()

            ' After this, DefinitionReference still works for an empty Definition, but a non-empty
            ' one reaches Source, which is now Nothing.
            _Source = Nothing

        End Sub

    End Class


#Region "IDS"


    ''' <summary>
    ''' Identifikační data IDS specifikace definované entity (třídy).
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class SemanticClassificationSystem
        Inherits SemanticClassification

        Friend Sub New(ByVal key As String, ByVal name As String, ByVal description As String, ByVal source As IdentificationSource, ByVal definitionReference As String, ByVal cube As Cube)
            MyBase.New(key, name, description, source, definitionReference, cube)
        End Sub

    End Class


#End Region

#End Region

End Namespace
