Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

  ''' <summary>
  ''' Provides access to a collection of <see cref="RowGroupPropertyDefinition"/> objects.
  ''' </summary>
  Public Class RowGroupCategoryPropertyCollection
    Implements IEnumerable(Of RowGroupPropertyDefinition)


#Region " Fields "

    ''' <summary>
    ''' Backing field for <see cref="Parent"/> property.
    ''' </summary>
    Private m_Parent As RowGroupCategory

    ''' <summary>
    ''' Backing field for collection of RowGroupPropertyDefinition objects.
    ''' </summary>
    Private m_Properties As Dictionary(Of IdentityKey, RowGroupPropertyDefinition)

    ''' <summary>
    ''' Set only by Dispose and never reset, so a disposed instance stays disposed.
    ''' </summary>
    Private m_IsDisposed As Boolean

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="parent">The owner.</param>
    Friend Sub New(ByVal parent As RowGroupCategory)
      MyBase.New()
      m_Parent = parent
      ' Entries are keyed by IdentityKey rather than by the identity object, so two identities
      ' with equal keys share one entry.
      m_Properties = New Dictionary(Of IdentityKey, RowGroupPropertyDefinition)
    End Sub

#End Region

#Region " Methods "

#Region " Add Functions "

    ''' <summary>
    ''' Creates a new <see cref="RowGroupPropertyDefinition"/> with the specified configuration parameters and adds it the <see cref="RowGroupCategoryPropertyCollection"/>.
    ''' </summary>
    ''' <param name="identity">The <see cref="IdentityBase"/> of the <see cref="RowGroupPropertyDefinition"/>.</param>
    ''' <param name="dataType">A <see cref="Columns.ColumnType"/> to define the data type of the <see cref="RowGroupPropertyDefinition"/>.</param>
    ''' <param name="aggregrationType">An overridden aggregation type for the <see cref="RowGroupPropertyDefinition"/>.</param>
    ''' <returns>A newly created <see cref="RowGroupPropertyDefinition"/>, or the existing one with the same identity.</returns>
    Public Function Add(ByVal identity As IdentityBase, ByVal dataType As Columns.ColumnType, ByVal aggregrationType As AggregationType) _
      As RowGroupPropertyDefinition

      ' Filled by TryGetValue when the key is already present, otherwise replaced below.
      Dim newProperty As RowGroupPropertyDefinition = Nothing
      ' When the key already exists, that entry is returned unchanged and dataType and
      ' aggregrationType are ignored, so callers cannot use Add to reconfigure a property.
      If m_Properties.TryGetValue(identity.Key, newProperty) = False Then

        newProperty = New RowGroupPropertyDefinition(identity, dataType, aggregrationType)
        m_Properties.Add(identity.Key, newProperty)

      End If
      Return newProperty

    End Function

    ''' <summary>
    ''' Creates a new <see cref="RowGroupPropertyDefinition"/> with the specified configuration parameters and adds it to the <see cref="RowGroupCategoryPropertyCollection"/>.
    ''' </summary>
    ''' <param name="identity">The <see cref="IdentityBase"/> of the <see cref="RowGroupPropertyDefinition"/>.</param>
    ''' <param name="unitType">A <see cref="Units.UnitType"/> to override the units type of the <see cref="RowGroupPropertyDefinition"/>.</param>
    ''' <param name="aggregrationType">An overridden aggregation type for the <see cref="RowGroupPropertyDefinition"/>.</param>
    ''' <returns>A newly created <see cref="RowGroupPropertyDefinition"/>, or the existing one with the same identity.</returns>
    Public Function Add(ByVal identity As IdentityBase, ByVal unitType As Units.UnitType, ByVal aggregrationType As AggregationType) _
      As RowGroupPropertyDefinition

      Dim newProperty As RowGroupPropertyDefinition = Nothing
      ' Same rule as the other overloads: an existing entry wins and unitType is ignored.
      If m_Properties.TryGetValue(identity.Key, newProperty) = False Then

        newProperty = New RowGroupPropertyDefinition(identity, unitType, aggregrationType)
        m_Properties.Add(identity.Key, newProperty)

      End If
      Return newProperty

    End Function

    ''' <summary>
    ''' Creates a new <see cref="RowGroupPropertyDefinition"/> with the specified configuration parameters and adds it the <see cref="RowGroupCategoryPropertyCollection"/>.
    ''' </summary>
    ''' <param name="identity">The <see cref="IdentityBase"/> of the <see cref="RowGroupPropertyDefinition"/>.</param>
    ''' <param name="unitOverride">A <see cref="Units.UnitDefinitionBase"/> to override the units of the <see cref="RowGroupPropertyDefinition"/>.</param>
    ''' <param name="aggregrationType">An overridden aggregation type for the <see cref="RowGroupPropertyDefinition"/>.</param>
    ''' <returns>A newly created <see cref="RowGroupPropertyDefinition"/>, or the existing one with the same identity.</returns>
    Public Function Add(ByVal identity As IdentityBase, ByVal unitOverride As Units.UnitDefinitionBase, ByVal aggregrationType As AggregationType) _
      As RowGroupPropertyDefinition

      Dim newProperty As RowGroupPropertyDefinition = Nothing
      ' Same rule as the other overloads: an existing entry wins and unitOverride is ignored.
      If m_Properties.TryGetValue(identity.Key, newProperty) = False Then

        newProperty = New RowGroupPropertyDefinition(identity, unitOverride, aggregrationType)
        m_Properties.Add(identity.Key, newProperty)

      End If
      Return newProperty

    End Function

    Friend Sub PropertyIdentityChanged(ByVal property1 As RowGroupPropertyDefinition)

      ' Dictionary.Add throws ArgumentException if the new key is already present, so the caller
      ' must ensure no other entry holds it.
      m_Properties.Add(property1.Identity.Key, property1)

    End Sub

#End Region

#Region " Remove "

    ''' <summary>
    ''' Remove an existing <see cref="RowGroupPropertyDefinition"/>.
    ''' </summary>
    ''' <param name="identity">Identity of the <see cref="RowGroupPropertyDefinition"/>.</param>
    ''' <returns>True: when the <see cref="RowGroupPropertyDefinition"/> was successfully removed. False: in all other cases.</returns>
    Public Function Remove(ByVal identity As IdentityBase) As Boolean

      ' Returns False instead of throwing when the key is absent.
      Return m_Properties.Remove(identity.Key)

    End Function

#End Region

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets an existing <see cref="RowGroupPropertyDefinition"/> by <see cref="IdentityBase"/>.
    ''' </summary>
    ''' <param name="identity">Search item identity.</param>
    ''' <returns>An existing <see cref="RowGroupPropertyDefinition"/></returns>
    ''' <remarks>If the search item identity is not part of the collection than a KeyNotFoundException will be thrown.</remarks>
    Default Public ReadOnly Property Item(ByVal identity As IdentityBase) As RowGroupPropertyDefinition
      Get
        ' Delegates to the key indexer, so both indexers throw KeyNotFoundException for an unknown
        ' key.
        Return Me.Item(identity.Key)
      End Get
    End Property

    ''' <summary>
    ''' Gets an existing <see cref="RowGroupPropertyDefinition"/> by <see cref="IdentityKey"/>.
    ''' </summary>
    ''' <param name="key">Search item key.</param>
    ''' <returns>An existing <see cref="RowGroupPropertyDefinition"/></returns>
    ''' <remarks>If the search item key is not part of the collection than a KeyNotFoundException will be thrown.</remarks>
    Default Public ReadOnly Property Item(ByVal key As IdentityKey) As RowGroupPropertyDefinition
      Get
        Return m_Properties(key)
      End Get
    End Property

    ''' <summary>
    ''' Gets value that indicates if a search item by <see cref="IdentityKey"/> is part of the <see cref="RowGroupCategoryPropertyCollection"/>.
    ''' </summary>
    ''' <param name="item">Search item identity.</param>
    ''' <returns>True: search item is part of the <see cref="RowGroupCategoryPropertyCollection"/>. False: in all other cases.</returns>
    Public ReadOnly Property Contains(ByVal item As IdentityKey) As Boolean
      Get
        ' Checks by key only, so any identity whose key is equal counts as contained.
        Return m_Properties.ContainsKey(item)
      End Get
    End Property

    ''' <summary>
    ''' Gets total number of <see cref="RowGroupPropertyDefinition"/> object part of the collection.
    ''' </summary>
    ''' <returns>Total number of <see cref="RowGroupPropertyDefinition"/> object.</returns>
    Public Shadows ReadOnly Property Count As Integer
      Get
        Return m_Properties.Count
      End Get
    End Property

    Public ReadOnly Property First As RowGroupPropertyDefinition
      Get
        ' Throws InvalidOperationException on an empty collection. Dictionary order is not
        ' specified, so this is not guaranteed to be the first property added.
        Return m_Properties.First().Value
      End Get
    End Property

#End Region

#Region " System.Collections.IEnumerable "

    Public Shadows Function GetEnumerator() As IEnumerator(Of RowGroupPropertyDefinition) _
      Implements IEnumerable(Of RowGroupPropertyDefinition).GetEnumerator

      ' Enumerates the live values; adding or removing during enumeration makes the enumerator
      ' throw InvalidOperationException.
      Return m_Properties.Values.GetEnumerator

    End Function

    Public Function GetEnumerator1() As IEnumerator _
        Implements IEnumerable.GetEnumerator

      ' The non-generic enumerator delegates to the generic one, so both yield the same sequence.
      Return Me.GetEnumerator

    End Function

#End Region

#Region " IDisposable implementation "

    Friend Sub Dispose()

      ' The guard makes repeated calls harmless.
      If False = IsDisposed Then

        ' After this, members that read m_Properties see Nothing.
        m_Properties = Nothing
        m_Parent = Nothing
        m_IsDisposed = True

      End If

    End Sub

    Public ReadOnly Property IsDisposed As Boolean
      Get
        Return m_IsDisposed
      End Get
    End Property

    Private Sub ThrowDisposedException()

      If IsDisposed Then

        Throw New ObjectDisposedException(Me.GetType().FullName)

      End If

    End Sub

#End Region

  End Class

End Namespace
