' Answers inclusion questions about IFC port rows for an include/exclude engine and carries
' related state. The helper's shared functions read a port's references: one asks the engine
' whether the port's single related element is included as an element, the other walks a
' connects-ports relationship to the port at its other end. An event-args type carries an optional
' model-view reload GUID, and a status type holds four inclusion flags whose disjunction gives
' overall inclusion.
Imports Belritro.Simplebim.Developer.Core.DataCube.Criteria
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Friend Class IncludeExcludeHelper

    ''' <summary>
    ''' The private constructor stops instances being created, so only the shared functions are
    ''' used.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Gives False unless the column references exactly one row, so zero or several related
    ''' elements never count as included.
    ''' </summary>
    Friend Shared Function DistributionPortHasIncludedRelatedElement(item As Row, relatedElementColumn As ColumnBase, engine As IncludeExcludeEngine) As Boolean
        Dim relatedElements As RowCollection = Nothing
        If Not item.Helper.TryGetReferencedRows(relatedElementColumn, relatedElements) OrElse relatedElements.Count <> 1 Then Return False
        Return engine.IsRowViewIncludedAsElement(relatedElements.First)
    End Function

    Friend Shared Function TryGetConnectedDistributionPort(item As Row, ByRef connectedDistributionPort As Row) As Boolean
        Dim distributionPortPorts As RowCollection = Nothing
        ' Exactly one connects-ports relationship is required. None or several give False, and the
        ' ByRef row is then left unchanged. The relationship is read through the port's ConnectedFrom
        ' (the port as related end; no key joins it with ConnectedTo).
        If Not item.Helper.TryGetReferencedRows(Belritro.Simplebim.Developer.Core.Libraries.IFC4.AttributeKeys.ConnectedFrom_of_IfcPort, distributionPortPorts) OrElse distributionPortPorts.Count <> 1 Then Return False
        Dim connectsPorts As Row = distributionPortPorts.First
        Dim connectedPort As Row = Nothing
        ' Whichever end of the relationship is not the item is returned, so with A relating and B
        ' related, A yields B and B yields A. If the relating port cannot be read, the result is
        ' False.
        If connectsPorts.Helper.TryGetReferencedRow(Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Ifc4Literals.IfcRelConnectsPorts_RelatingPort, connectedPort) Then
            ' IsNot compares object references, so the item is recognised only as the same Row
            ' instance.
            If connectedPort IsNot item Then
                connectedDistributionPort = connectedPort
                Return True
            ElseIf connectsPorts.Helper.TryGetReferencedRow(Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Ifc4Literals.IfcRelConnectsPorts_RelatedPort, connectedPort) Then
                connectedDistributionPort = connectedPort
                Return True
            End If
        End If

        Return False
    End Function

End Class

Friend Class IncludeExcludeLoadedInternalEventArgs

    Private _modelViewReloadGuid As Guid

    Friend Sub New(modelViewReloadGuid As Guid)
        _modelViewReloadGuid = modelViewReloadGuid
    End Sub

    Friend ReadOnly Property HasModelViewReloadGuid As Boolean
        Get
            ' Guid.Empty marks the absence of a reload GUID, so constructing with Guid.Empty makes
            ' this False.
            Return Not _modelViewReloadGuid.Equals(Guid.Empty)
        End Get
    End Property

    Friend ReadOnly Property ModelViewReloadGuid As Guid
        Get
            Return Me._modelViewReloadGuid
        End Get
    End Property

End Class

Friend Class RowViewIncludeStatus

    Private _includedAsElement As Boolean
    Private _includedAsContainer As Boolean
    Private _includedAsModel As Boolean
    Private _includedAsResource As Boolean

    ''' <summary>
    ''' Only the element and container flags are set here; the model and resource flags stay False
    ''' until their setters run.
    ''' </summary>
    Friend Sub New(ByVal includedAsElement As Boolean, ByVal includedAsContainer As Boolean)

        _includedAsElement = includedAsElement
        _includedAsContainer = includedAsContainer

    End Sub

    ''' <summary>
    ''' True if any of the four flags is set, so a row included only as a resource still counts as
    ''' included.
    ''' </summary>
    Friend ReadOnly Property IsIncluded As Boolean
        Get
            If _includedAsElement Then Return True
            If _includedAsContainer Then Return True
            If _includedAsModel Then Return True
            Return _includedAsResource
        End Get
    End Property

    Friend Property IsIncludedAsElement As Boolean
        Get
            Return _includedAsElement
        End Get
        Set(value As Boolean)
            _includedAsElement = value
        End Set
    End Property

    Friend Property IsIncludedAsContainer As Boolean
        Get
            Return _includedAsContainer
        End Get
        Set(value As Boolean)
            _includedAsContainer = value
        End Set
    End Property

    Friend Property IsIncludedAsModel As Boolean
        Get
            Return _includedAsModel
        End Get
        Set(value As Boolean)
            _includedAsModel = value
        End Set
    End Property

    Friend Property IsIncludedAsResource As Boolean
        Get
            Return _includedAsResource
        End Get
        Set(value As Boolean)
            _includedAsResource = value
        End Set
    End Property
End Class
