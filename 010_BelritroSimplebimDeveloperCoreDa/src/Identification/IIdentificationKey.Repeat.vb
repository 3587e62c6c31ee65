Namespace Identification
''' <summary>
''' Defines the unique attributes to reference a data cube item
''' </summary>
''' <remarks>All data cube items implement an <see cref="IIdentificationKey"/></remarks>
Public Interface IIdentificationKey

  ''' <summary>
  ''' Hash code of the given identity
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks>Use hash code e.g. for quickly sorting and searching items</remarks>
  ReadOnly Property Value() As Integer

  ''' <summary>
  ''' Value and GetHashCode are both documented as the identity's hash code, so an implementation
  ''' should return the same number from each.
  ''' </summary>
  ReadOnly Property IsValid() As Boolean

  ''' <summary>
  ''' Hash code of the given identity
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks>
  ''' <para>Use hash code e.g. for quickly sorting and searching items</para>
  ''' </remarks>
  Shadows Function GetHashCode() As Integer

End Interface
End Namespace
