Option Explicit On
Option Infer Off
Option Strict On

Imports System.Diagnostics

Namespace Identification


   ''' --------------------------------------------------------------------------------
   ''' <summary>
   ''' Represents the source that is used to identify objects in a data model.
   ''' </summary>
   ''' --------------------------------------------------------------------------------
   <DebuggerDisplay("{SourceKey} = {Name}")>
   Public NotInheritable Class IdentificationSource


      Implements IDisposable
      Implements IComparable(Of IdentificationSource)


      Private m_Id As Integer
      Private m_SourceKey As String
      Private m_Name As String
      Private m_SourceReference As System.Uri
      Private m_DefinitionReferenceBase As System.Uri
      Private m_SemanticLevel As SemanticLevel


      ''' <summary>
      ''' Starts with id -1, so Key.IsValid is False until Id is assigned a positive value.
      ''' </summary>
      Friend Sub New(ByVal sourceKey As String, ByVal name As String, ByVal semanticLevel As SemanticLevel, _
         sourceReference As System.Uri, definitionReferenceBase As System.Uri)
         m_SourceKey = sourceKey
         m_Name = name
         m_SemanticLevel = semanticLevel
         m_SourceReference = sourceReference
         m_DefinitionReferenceBase = definitionReferenceBase
         m_Id = -1
      End Sub

      ''' <summary>
      ''' Takes the id as given. Key.IsValid is True only when keyValue is positive.
      ''' </summary>
      Friend Sub New(ByVal keyValue As Integer, ByVal sourceKey As String, ByVal name As String, ByVal semanticLevel As SemanticLevel, _
        sourceReference As System.Uri, definitionReferenceBase As System.Uri)
         m_SourceKey = sourceKey
         m_Name = name
         m_SemanticLevel = semanticLevel
         m_SourceReference = sourceReference
         m_DefinitionReferenceBase = definitionReferenceBase
         m_Id = keyValue
      End Sub

      ''' <summary>
      ''' Gets the system-generated <see cref="IdentificationSourceKey">key</see> for this <see cref="IdentificationSource">source</see>.
      ''' </summary>
      Public ReadOnly Property Key As IdentificationSourceKey
         Get
            ' A new key is built from the current id on every read. After Id changes, earlier keys
            ' no longer match this source.
            Return New IdentificationSourceKey(m_Id)
         End Get
      End Property
      ''' <summary>
      ''' Equality, hash code and ordering all depend on this id. Changing it changes how the source
      ''' compares and hashes wherever it is already stored.
      ''' </summary>
      Friend Property Id As Integer
         Get
            Return m_Id
         End Get
         Set(value As Integer)
            m_Id = value
         End Set
      End Property

      ''' <summary>
      ''' The SourceKey that uniquely identifies this identification source.
      ''' </summary>
      Public ReadOnly Property SourceKey As String
         Get
            Return m_SourceKey
         End Get
      End Property

      ''' <summary>
      ''' The business name of this identification source.
      ''' </summary>
      Public ReadOnly Property Name As String
         Get
            Return m_Name
         End Get
      End Property

      ''' <summary>
      ''' Gets the <see cref="SemanticLevel">semantic level</see> of this identification source.
      ''' </summary>
      Public ReadOnly Property SemanticLevel As SemanticLevel
         Get
            Return m_SemanticLevel
         End Get
      End Property

      ''' <summary>
      ''' Gets the reference pointing to the source file from which this identification source was generated. Null if no source file is referenced.
      ''' </summary>
      Public ReadOnly Property SourceReference As Uri
         Get
            Return m_SourceReference
         End Get
      End Property

      ''' <summary>
      ''' Gets the definition reference base URL. It is used to express definitions in general.
      ''' Null if no source file is referenced.
      ''' </summary>
      Public ReadOnly Property DefinitionReferenceBase As Uri
         Get
            Return m_DefinitionReferenceBase
         End Get
      End Property

#Region " System.object overrides "
      Public Shared Operator =(ByVal left As IdentificationSource, ByVal right As IdentificationSource) As Boolean

         ' The first true case wins. A Nothing left operand equals only a Nothing right operand.
         ' Otherwise the typed Equals runs, and it returns False for a Nothing right operand.
         Select Case True
            Case left Is Nothing
               Return right Is Nothing
            Case Else
               Return left.Equals(right)
         End Select

      End Operator

      Public Shared Operator <>(ByVal left As IdentificationSource, ByVal right As IdentificationSource) As Boolean
         Return Not (left = right)
      End Operator

      ''' -------------------------------------------------------------------------------------
      ''' <summary>
      ''' Returns the hash code 
      ''' </summary>
      ''' -------------------------------------------------------------------------------------
      Public Overrides Function GetHashCode() As Integer
         ' The hash uses the id alone, matching Equals. Two sources with the same id but different
         ' SourceKey or Name count as equal.
         Return m_Id.GetHashCode
      End Function

      ''' -------------------------------------------------------------------------------------
      ''' <summary>
      ''' Determines whether the specified object is equal to the current object.
      ''' </summary>
      ''' <param name="obj">The <see cref="System.Object" /> to compare with the current object.</param>
      ''' <returns>
      ''' <c>true</c> if the specified object is equal to the current object; otherwise, <c>false</c>.
      ''' </returns>
      ''' -------------------------------------------------------------------------------------
      Public Overrides Function Equals(obj As Object) As Boolean
         ' TypeOf is False for Nothing, so Equals(Nothing) returns False.
         If Not TypeOf obj Is IdentificationSource Then Return False
         Return m_Id.Equals(DirectCast(obj, IdentificationSource).m_Id)
      End Function

      ''' <summary>
      ''' Determines whether the specified obj is equal to the current object.
      ''' </summary>
      ''' <param name="obj">The object.</param>
      ''' <returns>
      ''' <c>true</c> if the specified obj is equal to the current object; otherwise, <c>false</c>.
      ''' </returns>
      Public Overloads Function Equals(ByVal obj As IdentificationSource) As Boolean
         If obj Is Nothing Then Return False
         ' Comparing keys compares the id values, so this gives the same result as the Object
         ' overload.
         Return Me.Key = obj.Key
      End Function
#End Region ' System.object overrides


#Region " IComparable implementation"

      ''' --------------------------------------------------------------------------------
      ''' <summary>
      ''' Compares this instance to a specified object and returns an indication 
      ''' of their relative values.
      ''' </summary>
      ''' <param name="other">An object to compare to this instance, 
      ''' or a <c>Nothing</c> reference.</param>
      ''' <returns>
      ''' <list type="system.object">
      ''' <item>
      ''' A signed number indicating the relative values of this instance and value. 
      ''' </item>
      ''' <item>
      ''' Return value Less than zero: This instance is less than value.
      ''' </item>
      ''' <item>
      ''' Return value: Zero: This instance is equal to value.
      ''' </item>
      ''' <item>
      ''' Return value: Greater than zero: This instance is greater than value.
      ''' </item>
      ''' </list>
      ''' </returns>
      ''' --------------------------------------------------------------------------------
      Public Function CompareTo(ByVal other As IdentificationSource) As Integer _
      Implements IComparable(Of IdentificationSource).CompareTo

         ' Sources sort in ascending id order, so unassigned sources (-1) come before assigned
         ' ones. other must not be Nothing, because its field is read directly.
         Return m_Id.CompareTo(other.m_Id)

      End Function

#End Region ' IComparable implementation

#Region " Implements IDisposable "

      Private m_IsDisposed As Boolean

      Public ReadOnly Property IsDisposed As Boolean
         Get
            Return m_IsDisposed
         End Get
      End Property

      ''' <summary>
      ''' Only the two URI references are cleared. Key, SourceKey, Name and SemanticLevel stay
      ''' readable afterwards. Calls after the first do nothing.
      ''' </summary>
      Public Sub Dispose() Implements IDisposable.Dispose
         If Not Me.IsDisposed Then
            m_SourceReference = Nothing
            m_DefinitionReferenceBase = Nothing
            m_IsDisposed = True
         End If
      End Sub
#End Region ' Implements IDisposable

      Private Sub CheckDisposed()
         If Me.IsDisposed Then
            Throw New System.ObjectDisposedException(Me.GetType.FullName)
         End If
      End Sub

   End Class ' IdentificationSource


End Namespace ' Belritro.simplebim.Developer.Core.DataCube.Identification
