' Abstract base for identity objects that carries a source key, a name, a description, an integer
' id and its own metadata collection. The id starts at -1 and is assigned later through SetId, and
' Key wraps whatever id is current. Equality, hashing and ordering look only at the id, so any two
' instances that have not yet received an id compare equal. Dispose clears the metadata and then
' lets the subclass release its own state through DisposeChild.
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Runtime.CompilerServices

Imports Belritro.simplebim.Developer.Core.DataCube.Collections


Namespace Identification


   ''' --------------------------------------------------------------------------------
   ''' <summary>
   ''' Represents an identity base object, potentially having further restrictions 
   ''' incorporated in children classes.
   ''' </summary>
   ''' --------------------------------------------------------------------------------
   <DebuggerDisplay("{DebuggerDisplayValue}")>
   Public MustInherit Class IdentityBase
      Implements IDisposable
      Implements IComparable(Of IdentityBase)


      Private m_ID As Integer
      Private m_SourceKey As String
      Private m_Name As String
      Private m_Description As String
      Private m_Metadata As MetadataCollection
      Private m_IsDisposed As Boolean


      Friend Sub New(ByVal SourceKey As String, ByVal name As String, ByVal description As String)
         m_SourceKey = SourceKey
         m_Name = name
         m_Description = description
         m_ID = -1 ' Invalid key if not set by the collection
         m_Metadata = New MetadataCollection
      End Sub


      Public ReadOnly Property Name As String
         Get
            Return m_Name
         End Get
      End Property

      Public ReadOnly Property Description As String
         Get
            Return m_Description
         End Get
      End Property

      Public ReadOnly Property SourceKey As String
         Get
            Return m_SourceKey
         End Get
      End Property

      ''' <summary>
      ''' A new IdentityKey is built from the current id on every read, so it reflects any later
      ''' SetId call.
      ''' </summary>
      Public ReadOnly Property Key As IdentityKey
         Get
            Return New IdentityKey(Me.m_ID)
         End Get
      End Property

      Public ReadOnly Property Metadata As MetadataCollection
         Get
            Return m_Metadata
         End Get
      End Property

      ''' <summary>
      ''' Friend access limits id assignment to this assembly; changing the id also changes the
      ''' instance's hash code, equality and sort position.
      ''' </summary>
      Friend Sub SetId(ByVal id As Integer)
         Me.m_ID = id
      End Sub

      Friend ReadOnly Property GetId As Integer
         Get
            Return Me.m_ID
         End Get
      End Property

      ''' <summary>
      ''' Updates the identity base object.
      ''' </summary>
      ''' <param name="name">The new name of the identity base object. </param>
      ''' <param name="description">The new description of the identity base object.</param>
      Protected Overridable Sub Update(ByVal name As String, ByVal description As String)
         m_Name = name
         m_Description = description
      End Sub

#Region "System.Object overrides"

      ''' <summary>
      ''' Two Nothing operands are equal, and Nothing on the left against an instance is not;
      ''' otherwise Equals(Object) decides by id.
      ''' </summary>
      Public Shared Operator =(ByVal left As IdentityBase, ByVal right As IdentityBase) As Boolean
         Select Case True
            Case left Is Nothing : Return right Is Nothing
            Case Else : Return left.Equals(right)
         End Select
      End Operator
      Public Shared Operator <>(ByVal left As IdentityBase, ByVal right As IdentityBase) As Boolean
         Return Not (left = right)
      End Operator

      Public Overrides Function GetHashCode() As Integer
         Return m_ID.GetHashCode
      End Function

      ''' <summary>
      ''' Only the ids are compared, so instances of different subclasses with the same id are
      ''' equal; Nothing or any non-IdentityBase object gives False.
      ''' </summary>
      Public Overrides Function Equals(ByVal obj As Object) As Boolean
         If Not TypeOf obj Is IdentityBase Then Return False
         Return m_ID.Equals(DirectCast(obj, IdentityBase).m_ID)
      End Function

      ''' <summary>
      ''' Orders by ascending id, so id 3 sorts before id 7. The other instance must not be Nothing,
      ''' because its id field is read directly.
      ''' </summary>
      Public Function CompareTo(ByVal other As IdentityBase) As Integer Implements IComparable(Of IdentityBase).CompareTo
         Return m_ID.CompareTo(other.m_ID)
      End Function

      <EditorBrowsable(EditorBrowsableState.Never)>
      Public ReadOnly Property DebuggerDisplayValue As String
         Get
            Dim value As String

            Try
               ' A formatting failure is caught and its message is shown instead, so the debugger
               ' display never throws.
               value = String.Format(HDKDCubeStrings.Identity_ToString, Me.Name, Me.SourceKey)
            Catch ex As Exception
               value = ex.Message
            End Try

            Return value
         End Get
      End Property


#End Region ' System.Object overrides

#Region " Implements IDisposable "

      Public ReadOnly Property IsDisposed As Boolean
         Get
            Return m_IsDisposed
         End Get
      End Property

      ''' <summary>
      ''' Because the flag is set only at the end and checked first, repeated calls do nothing and
      ''' DisposeChild runs at most once.
      ''' </summary>
      Public Sub Dispose() Implements IDisposable.Dispose
         If Not Me.IsDisposed Then
            m_Metadata = Nothing
            DisposeChild()
            m_IsDisposed = True
         End If
      End Sub

      Private Sub CheckDisposed()
         If Me.IsDisposed Then
            Throw New System.ObjectDisposedException(Me.GetType.FullName)
         End If
      End Sub

      ''' <summary>
      ''' Subclasses release their own state here; it is called from Dispose after the metadata
      ''' reference has already been dropped.
      ''' </summary>
      Protected MustOverride Sub DisposeChild()


#End Region ' Implements IDisposable

   End Class

End Namespace ' Belritro.simplebim.Developer.Core.DataCube.Identification
