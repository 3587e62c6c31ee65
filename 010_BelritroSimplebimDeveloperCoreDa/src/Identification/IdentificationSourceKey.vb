Option Explicit On
Option Infer Off
Option Strict On



Namespace Identification


   ''' --------------------------------------------------------------------------------
   ''' <summary>
   ''' Represents the unique key of an identification source.
   ''' </summary>
   ''' --------------------------------------------------------------------------------
   Public Structure IdentificationSourceKey
      Implements IComparable(Of IdentificationSourceKey)

      ''' <summary>
      ''' A default-constructed key holds 0, which IsValid treats as invalid.
      ''' </summary>
      Private m_Key As Integer

      Public Sub New(ByVal key As Integer)
         Me.m_Key = key
      End Sub

      ''' <summary>
      ''' Gets the integer key value.
      ''' </summary>
      Public ReadOnly Property Value As Integer
         Get
            Return m_Key
         End Get
      End Property

      ''' <summary>
      ''' Gets a value whether this instance represents a valid key.
      ''' </summary>
      Public ReadOnly Property IsValid As Boolean
         Get
            ' Only positive values are valid. The default 0 and the unassigned -1 are both
            ' invalid.
            Return m_Key > 0
         End Get
      End Property

      ''' -------------------------------------------------------------------------------------
      ''' <summary>
      ''' Returns the hash code 
      ''' </summary>
      ''' -------------------------------------------------------------------------------------
      Public Overrides Function GetHashCode() As Integer
         ' The hash is the value itself. For example, key 7 hashes to 7, so equal keys always hash
         ' equally.
         Return m_Key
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
         Dim sourceKey As IdentificationSourceKey

         ' A key equals another key or a boxed Integer with the same value. For example, key 5
         ' equals 5 boxed as Object. Nothing and every other type give False.
         If TypeOf obj Is IdentificationSourceKey Then
            sourceKey = DirectCast(obj, IdentificationSourceKey)

         ElseIf TypeOf obj Is Integer Then
            Dim integerKey As Integer = DirectCast(obj, Integer)
            Return m_Key = integerKey

         ElseIf obj Is Nothing Then
            Return False

         Else
            Return False

         End If

         Return sourceKey.Value = Value
      End Function

      Public Shared Operator =(ByVal left As IdentificationSourceKey, ByVal right As IdentificationSourceKey) As Boolean
         Select Case True
            ' CObj boxes the structure, so the result is never Nothing. The first case is never
            ' taken, and comparison always goes to Equals.
            Case CObj(left) Is Nothing : Return CObj(right) Is Nothing
            Case Else : Return left.Equals(right)
         End Select
      End Operator

      Public Shared Operator <>(ByVal left As IdentificationSourceKey, ByVal right As IdentificationSourceKey) As Boolean
         Return Not (left = right)
      End Operator

      ''' <summary>
      ''' Determines whether the specified obj is equal to the current object.
      ''' </summary>
      ''' <param name="obj">The object.</param>
      ''' <returns>
      ''' <c>true</c> if the specified obj is equal to the current object; otherwise, <c>false</c>.
      ''' </returns>
      Public Overloads Function Equals(ByVal obj As IdentificationSourceKey) As Boolean
         Return Value = obj.Value
      End Function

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
      Public Function CompareTo(ByVal other As IdentificationSourceKey) As Integer Implements IComparable(Of IdentificationSourceKey).CompareTo
         ' Keys order by their integer value, so -1 sorts before 0 and 0 sorts before any valid
         ' key.
         Return m_Key.CompareTo(other.m_Key)
      End Function

   End Structure


End Namespace ' Belritro.simplebim.Developer.Core.DataCube.Identification
