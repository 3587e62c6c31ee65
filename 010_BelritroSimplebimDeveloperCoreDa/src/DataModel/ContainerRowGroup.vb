Namespace DataModel

    ''' <summary>
    ''' A special group meant to only act as container for child groups, but not for rows.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")> _
    Public Class ContainerRowGroup
        Inherits RowGroupBase

        Public Sub New(ByVal name As String, ByVal model As Model)
            ' Passes Nothing as the classification, so this group has none.
            MyBase.New(name, Nothing, model)
        End Sub

        Public Sub New(ByVal name As String, ByVal classification As Belritro.Simplebim.Developer.Core.DataCube.Identification.ClassificationBase, ByVal model As Model)
            MyBase.New(name, classification, model)
        End Sub

        Friend Sub New(ByVal parent As ModelRowGroupCollection, ByVal name As String, ByVal classification As Belritro.Simplebim.Developer.Core.DataCube.Identification.ClassificationBase, ByVal model As Model)
            MyBase.New(parent, name, classification, model)
        End Sub
        ''' <summary>
        ''' Friend overload used when the group is created inside a parent collection; also passes
        ''' no classification.
        ''' </summary>
        Friend Sub New(ByVal parent As ModelRowGroupCollection, ByVal name As String, ByVal model As Model)
            MyBase.New(parent, name, Nothing, model)
        End Sub

        Protected Overrides Sub AppendChildToStream(ByVal section As Serialization.StreamSectionWriter)
            ' Each child is written as a RowGroup section that is closed straight away, so no
            ' child content goes into the stream here.
            Dim childSection As New Serialization.StreamSectionWriter(Serialization.FormatId.RowGroup, section)
            childSection.Close()
        End Sub

#Region "Sections"

        Protected Overrides Sub HandlePrepareReplace(ByVal other As RowGroupBase)
            'Do nothing, the standard implementation works for this class as well
        End Sub

        Public Overrides ReadOnly Property GroupType As RowGroupType
            Get
                Return RowGroupType.Container
            End Get
        End Property

        ''' <summary>
        ''' A container holds only child groups, so it never has rows of its own.
        ''' </summary>
        Public Overrides ReadOnly Property CanHaveLocalRows As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Child groups are always kept as they are and are never filtered.
        ''' </summary>
        Public Overrides ReadOnly Property CanFilterChildGroups As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Do nothing- container group cannot have rows
        ''' </summary>
        Protected Overrides Sub UpdateRowsIfNeeded()
            'Do nothing
        End Sub

        ''' <summary>
        ''' Do nothing- container group does not respect column add
        ''' </summary>
        Friend Overrides Sub HandleDefaultColumnAdded()
            'Do nothing
        End Sub


        ''' <summary>
        ''' Do nothing- Handle changes in child collection, but for aggregation only
        ''' </summary>
        Protected Overrides Sub HandleChildGroupAdded(ByVal item As RowGroupBase)
            'Do nothing
        End Sub

        ''' <summary>
        ''' Do nothing- Handle changes in child collection, but for aggregation only
        ''' </summary>
        Protected Overrides Sub HandleChildGroupRemoved(ByVal item As RowGroupBase)
            'Do nothing
        End Sub

#End Region

#Region "Debugging Info"

        ''' <summary>
        ''' Returns the display value for the debugger
        ''' </summary>
        ''' <value>A string</value>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                Return Me("Containergruppe")
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Disposal needs no extra step, since this group owns no rows or aggregation state.
        ''' </summary>
        Protected Overrides Sub HandleBaseDisposing()
            'Do nothing
        End Sub


    End Class

End Namespace
