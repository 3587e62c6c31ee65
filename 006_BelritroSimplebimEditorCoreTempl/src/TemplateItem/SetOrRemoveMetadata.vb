Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification


Namespace TemplateItem
''' <summary>
''' Allows to define, which metadata to be added to which object and model items
''' </summary>
Public Class SetOrRemoveMetadata
    Inherits TemplateItemBase

    Sub New(targetType As String, action As String)
        ' The optional text is passed as Nothing.
        Me.New(targetType, Nothing, action)
    End Sub


    Public Sub New(targetType As String, optionalText As String, action As String)
        MyBase.New()
        _targetType = targetType
        Me.Action = action
    End Sub

    Private Function FormatActionType(input As String) As String
        If String.IsNullOrEmpty(input) Then Return input
        Return input.Trim
    End Function

    Private _targetType As String
    ''' <summary>
    ''' Cached parse of _targetType. Nothing means it has not been parsed yet.
    ''' </summary>
    Private _metadataTarget As Nullable(Of MetadataTarget)


    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            If Not HasTargetType() Then Return False

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Gets if the filter has a target type = it is not of MetadataType.Invalid or MetadataType.NotSet
    ''' </summary>
    Public ReadOnly Property HasTargetType As Boolean
        Get
            ' Case Nothing matches the zero value of MetadataTarget, whichever member that is.
            Select Case TargetTypeResolved
                Case Nothing, MetadataTarget.Invalid
                    Return False
            End Select
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Gets the metadata type for the setting or removing metadata from entities
    ''' </summary>
    Public Property TargetType As String
        Get
            Return _targetType
        End Get
        Set(value As String)
            ' Assigning the same string keeps the cache. A different string clears it, which also
            ' discards a value set through TargetTypeResolved or TargetResolved.
            If _targetType = value Then Return
            _targetType = value
            _metadataTarget = Nothing
        End Set
    End Property

    Public Property TargetTypeResolved As MetadataTarget
        Get
            If _metadataTarget Is Nothing Then
                ' A blank target type resolves to Unset, and that result is cached too.
                If String.IsNullOrWhiteSpace(_targetType) Then
                    _metadataTarget = MetadataTarget.Unset
                    Return _metadataTarget.Value
                End If

                ' Matching ignores case but not surrounding spaces. For example, "ModelView"
                ' resolves to ModelView, while " group" and "model view" resolve to Invalid.
                Select Case _targetType.ToLower()
                    Case "identity"
                        _metadataTarget = MetadataTarget.Identity
                    Case "classification"
                        _metadataTarget = MetadataTarget.Classification
                    Case "group"
                        _metadataTarget = MetadataTarget.Group
                    Case "cube"
                        _metadataTarget = MetadataTarget.Cube
                    Case "model"
                        _metadataTarget = MetadataTarget.Model
                    Case "modelview"
                        _metadataTarget = MetadataTarget.ModelView
                    Case Else
                        _metadataTarget = MetadataTarget.Invalid
                End Select
            End If

            Return _metadataTarget.Value
        End Get
        Set(value As MetadataTarget)
            ' Overrides the parsed value until TargetType is assigned a different string.
            _metadataTarget = value
        End Set
    End Property

    Public ReadOnly Property HasAction As Boolean
        Get
            ' A blank action still counts, because it resolves to Default rather than Invalid.
            Return ActionResolved <> TemplateItemAction.Invalid
        End Get
    End Property

    Private _action As String

    ''' <summary>
    ''' Gets the action to be performed on the adjacent footprint, can be:
    ''' - ADDORREPLACE -> adds the metadata or replaces its value
    ''' - ADDIFMISSING -> adds the metadata with the given text if not existing
    ''' - REMOVE -> removes the metadata
    ''' - IGNORE -> ignore the command
    ''' </summary>
    Public Property Action As String
        Get
            Return _action
        End Get
        Set(value As String)
            ' Assigning a different string clears the cached ActionResolved, so it is reparsed on
            ' the next read.
            If _action = value Then Return
            _action = value
            _actionEnum = Nothing
        End Set
    End Property


    Private _actionEnum As Nullable(Of TemplateItemAction)

    Public Property ActionResolved As TemplateItemAction
        Get
            If _actionEnum Is Nothing Then
                If String.IsNullOrWhiteSpace(_action) Then
                    _actionEnum = TemplateItemAction.Default
                    Return _actionEnum.Value
                End If

                ' Matching is case-insensitive and untrimmed, so "Remove" resolves but " remove"
                ' becomes Invalid.
                Select Case _action.ToLower
                    Case "addorreplace"
                        _actionEnum = TemplateItemAction.AddOrReplace
                    Case "addifmissing"
                        _actionEnum = TemplateItemAction.AddIfMissing

                    Case "remove"
                        _actionEnum = TemplateItemAction.Remove
                    Case "ignore"
                        _actionEnum = TemplateItemAction.Ignore
                    Case Else
                        _actionEnum = TemplateItemAction.Invalid
                End Select

            End If

            Return _actionEnum.Value
        End Get
        Set(value As TemplateItemAction)
            _actionEnum = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the key or name of the target that is resolved by the templating engine to construct the metadata
    ''' </summary>
    Public Property TargetKeyOrName As String

    ''' <summary>
    ''' True once resolution has been attempted or a target was assigned. A stored object may still
    ''' be Nothing.
    ''' </summary>
    Private _isTargetResolved As Boolean

    ''' <summary>
    ''' Gets if the metadata target was resolved - this property will be use to store a valid, existing node / object, not just a key or lookup value
    ''' </summary>
    Public ReadOnly Property IsTargetResolved As Boolean
        Get
            Return _isTargetResolved
        End Get
    End Property

    ''' <summary>
    ''' either cube, model, model-view, identity, classification or group!
    ''' </summary>
    Private _targetObject As Object


    ''' <summary>
    ''' Assigning a known object type also sets TargetTypeResolved to match it, overriding what
    ''' TargetType parsed to. The first matching type check wins.
    ''' </summary>
    Public Property TargetResolved As Object
        Get
            Return _targetObject
        End Get
        Set(value As Object)
            ' Clearing the target allows TryResolveTargetIdentity to look it up again.
            If value Is Nothing Then
                _targetObject = Nothing
                _isTargetResolved = False
                Return
            End If

            If TypeOf value Is Cube Then
                TargetTypeResolved = MetadataTarget.Cube
                _targetObject = value
                _isTargetResolved = True
                Return
            End If

            If TypeOf value Is Model Then
                TargetTypeResolved = MetadataTarget.Model
                _targetObject = value
                _isTargetResolved = True
                Return
            End If

            If TypeOf value Is ModelView Then
                TargetTypeResolved = MetadataTarget.ModelView
                _targetObject = value
                _isTargetResolved = True
                Return
            End If

            If TypeOf value Is IdentityBase Then
                TargetTypeResolved = MetadataTarget.Identity
                _targetObject = value
                _isTargetResolved = True
                Return
            End If
            If TypeOf value Is ClassificationBase Then
                TargetTypeResolved = MetadataTarget.Classification
                _targetObject = value
                _isTargetResolved = True
                Return
            End If

            'For the case a group should directly be resolved
            If TypeOf value Is RowGroupBase Then
                TargetTypeResolved = MetadataTarget.Group
                _targetObject = value
                _isTargetResolved = True
                Return
            End If

            ' An object of any other type is not stored, yet counts as resolved, so no identity
            ' lookup follows.
            _targetObject = Nothing
            _isTargetResolved = True

        End Set
    End Property

    ''' <summary>
    ''' Works only for Identity targets. The lookup runs at most once, because the flag is set
    ''' before the call. A failed lookup is therefore not retried, even with another cube.
    ''' </summary>
    Public Function TryResolveTargetIdentity(cube As Cube) As Boolean
        If TargetTypeResolved <> MetadataTarget.Identity Then Return False

        Dim identity As IdentityBase = Nothing

        If Not Me._isTargetResolved Then
            Me._isTargetResolved = True
            If Helper.TryGetIdentity(_TargetKeyOrName, True, cube, identity) Then
                _targetObject = identity
            End If
        End If

        ' True also when an identity was assigned earlier through TargetResolved.
        Return _targetObject IsNot Nothing
    End Function


    Public ReadOnly Property Items As New List(Of MetadataItem)

End Class
End Namespace
