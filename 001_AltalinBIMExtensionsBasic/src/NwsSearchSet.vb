' Holds one named list of entity handle strings together with an optional quantity attribute (ID,
' display name, numeric value and text) used in labels. It also holds a SortedList of child sets,
' one per location. AddSearchSetsForLocations fills the children by splitting a temporary copy of
' a design entity group on a location attribute and querying the project for each part. The
' exporter reads names, handles, counts and children through the read-only properties, and
' everything except the child list is fixed at construction.
Imports Altalin.BIM.WrapperAdapter
Imports Altalin.BIM.Models.Design.Metadata
Imports Altalin.BIM.Engine.Models.Linking

Public Class NwsSearchSet

#Region "Fields"

    Private sName As String
    Private sQuantityAttributeID As String
    Private sQuantityAttributeName As String
    Private dQuantityValue As Double
    Private sQuantityValueAsString As String
    Private oEntityHandles As ArrayList
    ''' <summary>
    ''' Child sets are keyed by the integer index of the split part they came from.
    ''' </summary>
    Private oSearchSetsForLocations As SortedList

#End Region

#Region "Constructor"

    Public Sub New(ByVal Name As String, ByVal QuantityAttributeID As String, ByVal QuantityAttributeName As String, ByVal QuantityValue As Double, ByVal QuantityValueAsString As String, ByVal EntityHandles As ArrayList)
        sName = Name
        sQuantityAttributeID = QuantityAttributeID
        sQuantityAttributeName = QuantityAttributeName
        dQuantityValue = QuantityValue
        sQuantityValueAsString = QuantityValueAsString
        oEntityHandles = EntityHandles
        oSearchSetsForLocations = New SortedList()
    End Sub

#End Region

#Region "Public properties"

    Public ReadOnly Property Name As String
        Get
            Return sName
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 rather than failing when the set was built without a handle list.
    ''' </summary>
    Public ReadOnly Property EntityCount As Integer
        Get
            If oEntityHandles Is Nothing Then
                Return 0
            Else
                Return oEntityHandles.Count
            End If
        End Get
    End Property

    ''' <summary>
    ''' True only for the exact ID "COUNT", in which case the exporter labels the set with the
    ''' entity count alone; a Nothing ID gives False.
    ''' </summary>
    Public ReadOnly Property QuantityAttributeIsCount As Boolean
        Get
            If sQuantityAttributeID = "COUNT" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property QuantityAttribute As String
        Get
            Return sQuantityAttributeName
        End Get
    End Property

    Public ReadOnly Property QuantityValue As Double
        Get
            Return dQuantityValue
        End Get
    End Property

    Public ReadOnly Property QuantityValueAsString As String
        Get
            Return sQuantityValueAsString
        End Get
    End Property

    ''' <summary>
    ''' Returns the held list itself, so changes made through it alter this set's handles and count.
    ''' </summary>
    Public ReadOnly Property EntityHandles As ArrayList
        Get
            Return oEntityHandles
        End Get
    End Property

    Public ReadOnly Property SearchSetsForLocations As SortedList
        Get
            Return oSearchSetsForLocations
        End Get
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Does nothing unless Project, DesignEntityGroup and LocationAttribute are all set. Otherwise
    ''' Split runs on the result of GetTemporaryCopy, and each part that selects at least one entity
    ''' becomes a child set, named by GetSearchSetName, with handles formatted for the host named by
    ''' HostName.
    ''' </summary>
    Public Sub AddSearchSetsForLocations(ByVal HostName As String, ByVal Project As LinkingModel, ByVal DesignEntityGroup As DesignEntityGroup, ByVal LocationAttribute As AttributeType)
        Dim oTemporaryDesignEntityGroup As TemporaryDesignEntityGroup
        Dim oTemporaryDesignEntityGroupsForLocation As TemporaryDesignEntityGroupCollection
        Dim oSearchSetForLocation As NwsSearchSet
        Dim oEntityIDs As WrapperAdapter.DesignModel.Data.EntityHandleReadonlyCollection
        Dim i As Integer

        If Not Project Is Nothing And Not DesignEntityGroup Is Nothing And Not LocationAttribute Is Nothing Then
            ' Get temporary design entity group
            oTemporaryDesignEntityGroup = DesignEntityGroup.GetTemporaryCopy(True)
            ' Get temporary design entity groups for locations
            oTemporaryDesignEntityGroupsForLocation = oTemporaryDesignEntityGroup.Split(LocationAttribute.ID, False, Project)
            For i = 0 To oTemporaryDesignEntityGroupsForLocation.Count - 1
                oTemporaryDesignEntityGroup = oTemporaryDesignEntityGroupsForLocation(i)
                oEntityIDs = Project.GetEntitySelection(oTemporaryDesignEntityGroup.DesignEntitySelectionRule)
                ' Empty parts are skipped, but their index is still consumed, so keys can have
                ' gaps, e.g. 0 and 2 when part 1 is empty, while children stay in split order. A
                ' second call on the same instance reuses keys from 0, and SortedList.Add throws
                ' for a key already present.
                If oEntityIDs.Count > 0 Then
                    If Not IsNothing(DesignEntityGroup.DefaultAttribute) Then
                        ' The quantity attribute ID and name come from the parent group, while the
                        ' value and its text are computed for this part alone.
                        oSearchSetForLocation = New NwsSearchSet(GetSearchSetName(Project, DesignEntityGroup, oTemporaryDesignEntityGroup, LocationAttribute), DesignEntityGroup.DefaultAttribute.ID, DesignEntityGroup.DefaultAttribute.Name, oTemporaryDesignEntityGroup.DefaultAttributeQuantity(Project), oTemporaryDesignEntityGroup.DefaultAttributeQuantityAsString(Project), NwsHelper.GetNwsEntityHandles(oEntityIDs, NwsHelper.GetTypeOfHost(HostName)))
                    Else
                        ' Nothing passed for the Double parameter becomes 0.
                        oSearchSetForLocation = New NwsSearchSet(GetSearchSetName(Project, DesignEntityGroup, oTemporaryDesignEntityGroup, LocationAttribute), Nothing, Nothing, Nothing, Nothing, NwsHelper.GetNwsEntityHandles(oEntityIDs, NwsHelper.GetTypeOfHost(HostName)))
                    End If
                    oSearchSetsForLocations.Add(i, oSearchSetForLocation)
                End If
            Next
        End If
    End Sub

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Labels a part with the parent name and location value, then either the part's default
    ''' attribute and quantity text or its entity count, e.g. "Doors - Level 2 (Area = 4.2)" or
    ''' "Doors - Level 2 (5)". Without a location attribute, only the parent name is returned.
    ''' </summary>
    Private Function GetSearchSetName(ByVal Project As LinkingModel, ByVal ParentDesignEntityGroup As DesignEntityGroup, ByVal DesignEntityGroup As TemporaryDesignEntityGroup, ByVal LocationAttribute As AttributeType) As String
        If Not LocationAttribute Is Nothing Then
            If Not DesignEntityGroup.DefaultAttribute(Project) Is Nothing Then
                Return ParentDesignEntityGroup.Name & " - " & GetLocationValue(DesignEntityGroup, LocationAttribute) & " (" & DesignEntityGroup.DefaultAttribute(Project).Name & " = " & DesignEntityGroup.DefaultAttributeQuantityAsString(Project) & ")"
            Else
                Return ParentDesignEntityGroup.Name & " - " & GetLocationValue(DesignEntityGroup, LocationAttribute) & " (" & CStr(DesignEntityGroup.DesignEntityCount) & ")"
            End If
        Else
            Return ParentDesignEntityGroup.Name
        End If
    End Function

    ''' <summary>
    ''' Returns the value text of the last selection criterion whose attribute ID matches the
    ''' location attribute. When none matches it returns an empty string, which leaves a label such
    ''' as "Doors -  (5)".
    ''' </summary>
    Private Function GetLocationValue(ByVal DesignEntityGroup As TemporaryDesignEntityGroup, ByVal LocationAttribute As AttributeType) As String
        Dim oCriterion As TemporaryDesignEntitySelectionCriterion
        Dim iCriterion As Integer
        ' Reverse loop as the last attributes tend to be the most relevant
        For iCriterion = DesignEntityGroup.DesignEntitySelectionRule.EntitySelectionCriteria.Count - 1 To 0 Step -1
            oCriterion = DesignEntityGroup.DesignEntitySelectionRule.EntitySelectionCriteria(iCriterion)
            If oCriterion.AttributeID = LocationAttribute.ID Then
                Return oCriterion.ValueAsString(LocationAttribute)
            End If
        Next
        Return ""
    End Function

#End Region

End Class
