Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports System.Collections.generic
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Query
    ''' <summary>
    ''' Abstract base class for QueryItems that represent a value, which is a single cell, to be exact
    ''' </summary>
    ''' <remarks>
    ''' This class is normally not inherited directly but indirectly thru <see cref="QueryItem" />, which sets Accessibility to public for all non-abstract classes.
    ''' Items that inherit from QueryItem are more or less designed to bridge the gap between the user interface and the datacube object model.
    ''' So, these objects should be derived so that they are easy to use for the developer, not necessarily for maximum processing efficiency.
    ''' </remarks>
    Public MustInherit Class ValueQueryItem
        Inherits RowQueryItem

        Private p_columnIdentities As List(Of IdentityBase)

        ''' <summary>
        ''' a convenience property to check whether the queryItem has any columnIdentities
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>
        ''' <seealso cref="ColumnIdentity" />
        ''' <seealso cref="ColumnIdentities" />
        ''' </remarks>
        Public ReadOnly Property HasColumnIdentities As Boolean
            Get
                HasColumnIdentities = p_columnIdentities.Count > 0
            End Get
        End Property
        ''' <summary>
        ''' A convenience property to return the first or only ColumnIdentity
        ''' </summary>
        ''' <value></value>
        ''' <returns>
        ''' The 1st identity as <see cref="IdentityBase" />
        ''' Nothing if none is defined.
        ''' </returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ColumnIdentity As IdentityBase
            Get
                ' Returns Nothing rather than failing when no identities were given, so callers
                ' must test for Nothing or check HasColumnIdentities first.
                ColumnIdentity = If(p_columnIdentities.Count > 0, p_columnIdentities.First, Nothing)
            End Get
        End Property

        ''' <summary>
        ''' A readonly list of all ColumnIdentities
        ''' </summary>
        ''' <value></value>
        ''' <returns>
        ''' A list of <see cref="IdentityBase" />
        ''' </returns>
        ''' <remarks>
        ''' Normally, this list should have 1 entry only. Otherwise use a specific sub-class.
        ''' </remarks>
        Public ReadOnly Property ColumnIdentities As ReadOnlyCollection(Of IdentityBase)
            Get
                ' Each call gives a new read-only wrapper over the item's own list; callers cannot
                ' add or remove entries through it.
                ColumnIdentities = p_columnIdentities.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' Returns the <see cref="DataModel.Columns.ColumnType" /> Enum for each speciliazation
        ''' </summary>
        ''' <value></value>
        ''' <returns>
        ''' A <seealso cref="ColumnType" />
        ''' </returns>
        ''' <remarks>
        ''' Must be implemented by each specialization
        ''' </remarks>
        Public MustOverride ReadOnly Property ValueType As ColumnType

        ''' <param name="columnIdentities"> a list of <see cref="IdentityBase" /> objects
        ''' </param>
        Protected Sub New(ByVal columnIdentities As IEnumerable(Of IdentityBase))
            MyBase.New()
            ' The entries are copied, so later changes to the caller's sequence do not affect this
            ' item. Order is kept, and duplicates and Nothing entries are stored as given.
            p_columnIdentities = New List(Of IdentityBase)
            ' A Nothing argument fails here with a NullReferenceException.
            For Each columnIdentity As IdentityBase In columnIdentities
                p_columnIdentities.Add(columnIdentity)
            Next
        End Sub


        Protected Sub AppendColumnIdentitiesToStream(ByVal section As StreamSectionWriter)
            ' The count comes first so a reader knows how many values follow. For two identities
            ' this writes 2 and then two Int32 type values.
            section.PushInt32(p_columnIdentities.Count)
            For Each identity As IdentityBase In p_columnIdentities
                ' Only each identity's TypeAsEnum is written, in list order, so the stream holds
                ' no other data from the identity.
                section.PushInt32(identity.TypeAsEnum)
            Next
        End Sub
    End Class
End Namespace
