Imports System.Drawing

Public Class Bitmap16

    ''' <summary>
    ''' Backing caches for the properties below; each stays Nothing until its property is first
    ''' read, then keeps that one Bitmap for the life of the process.
    ''' </summary>
    Private Shared _empty As Bitmap
    Private Shared _validationPassed As Bitmap
    Private Shared _validationFailed As Bitmap
    Private Shared _validationWarning As Bitmap
    Private Shared _validationNotValidated As Bitmap
    Private Shared _groupContainer As Bitmap
    Private Shared _groupManual As Bitmap
    Private Shared _groupManualAdd As Bitmap
    Private Shared _groupManualRemove As Bitmap
    Private Shared _groupManualFilter As Bitmap
    Private Shared _groupManualAddFilter As Bitmap
    Private Shared _groupManualRemoveFilter As Bitmap
    Private Shared _groupRuleBased As Bitmap
    Private Shared _groupRuleBasedFilter As Bitmap
    Private Shared _groupUngrouped As Bitmap
    Private Shared _groupCategory As Bitmap
    Private Shared _objectSingle As Bitmap
    Private Shared _objectFolder As Bitmap
    Private Shared _objectContainer As Bitmap

    Public Shared ReadOnly Property Empty As Bitmap
        Get
            ' Pattern shared by every property: load the resource only while the cache is Nothing,
            ' store it, and return the cached object on this and all later calls. Generated
            ' My.Resources accessors build a new Bitmap on each read, so caching keeps one
            ' instance per image. Callers all receive that same instance, so none should dispose
            ' or alter it; the field is never reset, and later readers would get the disposed
            ' object.
            If _empty Is Nothing Then
                _empty = My.Resources.Empty_16
            End If
            Return _empty
        End Get
    End Property

    ''' <summary>
    ''' The validation images map one to one onto the PASS, FAIL, WARNING and UNKNOWN small
    ''' resources; only the resource name differs from the getter above.
    ''' </summary>
    Public Shared ReadOnly Property ValidationPassed As Bitmap
        Get
            If _validationPassed Is Nothing Then
                _validationPassed = My.Resources.PASS_SMALL
            End If
            Return _validationPassed
        End Get
    End Property

    Public Shared ReadOnly Property ValidationFailed As Bitmap
        Get
            If _validationFailed Is Nothing Then
                _validationFailed = My.Resources.FAIL_SMALL
            End If
            Return _validationFailed
        End Get
    End Property

    Public Shared ReadOnly Property ValidationWarning As Bitmap
        Get
            If _validationWarning Is Nothing Then
                _validationWarning = My.Resources.WARNING_SMALL
            End If
            Return _validationWarning
        End Get
    End Property

    Public Shared ReadOnly Property ValidationNotValidated As Bitmap
        Get
            If _validationNotValidated Is Nothing Then
                _validationNotValidated = My.Resources.UNKNOWN_SMALL
            End If
            Return _validationNotValidated
        End Get
    End Property

    ''' <summary>
    ''' Each group image reads exactly one resource, so swapping an icon means editing only the
    ''' assignment inside its getter, while adding one needs a new field, property and resource
    ''' entry.
    ''' </summary>
    Public Shared ReadOnly Property GroupContainer As Bitmap
        Get
            If _groupContainer Is Nothing Then
                _groupContainer = My.Resources.GROUP_CONTAINER_SMALL
            End If
            Return _groupContainer
        End Get
    End Property

    Public Shared ReadOnly Property GroupManual As Bitmap
        Get
            If _groupManual Is Nothing Then
                _groupManual = My.Resources.GROUP_MANUAL_SMALL
            End If
            Return _groupManual
        End Get
    End Property

    Public Shared ReadOnly Property GroupManualAdd As Bitmap
        Get
            If _groupManualAdd Is Nothing Then
                _groupManualAdd = My.Resources.GROUP_MANUAL_ADD_SMALL
            End If
            Return _groupManualAdd
        End Get
    End Property

    Public Shared ReadOnly Property GroupManualRemove As Bitmap
        Get
            If _groupManualRemove Is Nothing Then
                _groupManualRemove = My.Resources.GROUP_MANUAL_REMOVE_SMALL
            End If
            Return _groupManualRemove
        End Get
    End Property

    ''' <summary>
    ''' The filter variants read resources named with the lowercase _16 suffix instead of _SMALL;
    ''' the getter logic is unchanged.
    ''' </summary>
    Public Shared ReadOnly Property GroupManualFilter As Bitmap
        Get
            If _groupManualFilter Is Nothing Then
                _groupManualFilter = My.Resources.group_manual_filter_16
            End If
            Return _groupManualFilter
        End Get
    End Property

    Public Shared ReadOnly Property GroupManualAddFilter As Bitmap
        Get
            If _groupManualAddFilter Is Nothing Then
                _groupManualAddFilter = My.Resources.group_manual_add_filter_16
            End If
            Return _groupManualAddFilter
        End Get
    End Property

    Public Shared ReadOnly Property GroupManualRemoveFilter As Bitmap
        Get
            If _groupManualRemoveFilter Is Nothing Then
                _groupManualRemoveFilter = My.Resources.group_manual_remove_filter_16
            End If
            Return _groupManualRemoveFilter
        End Get
    End Property

    ''' <summary>
    ''' Rule-based images follow the same _16 naming as the filter variants above.
    ''' </summary>
    Public Shared ReadOnly Property GroupRuleBased As Bitmap
        Get
            If _groupRuleBased Is Nothing Then
                _groupRuleBased = My.Resources.group_rulebased_16
            End If
            Return _groupRuleBased
        End Get
    End Property

    Public Shared ReadOnly Property GroupRuleBasedFilter As Bitmap
        Get
            If _groupRuleBasedFilter Is Nothing Then
                _groupRuleBasedFilter = My.Resources.group_rulebased_filter_16
            End If
            Return _groupRuleBasedFilter
        End Get
    End Property

    ''' <summary>
    ''' Ungrouped and category images come back to the _SMALL resource names.
    ''' </summary>
    Public Shared ReadOnly Property GroupUngrouped As Bitmap
        Get
            If _groupUngrouped Is Nothing Then
                _groupUngrouped = My.Resources.GROUP_UNGROUPED_SMALL
            End If
            Return _groupUngrouped
        End Get
    End Property

    Public Shared ReadOnly Property GroupCategory As Bitmap
        Get
            If _groupCategory Is Nothing Then
                _groupCategory = My.Resources.GROUP_CATEGORY_SMALL
            End If
            Return _groupCategory
        End Get
    End Property

    ''' <summary>
    ''' Object images cover single, folder and container entries, each cached in its own field just
    ''' like the group images.
    ''' </summary>
    Public Shared ReadOnly Property ObjectSingle As Bitmap
        Get
            If _objectSingle Is Nothing Then
                _objectSingle = My.Resources.OBJECT_SMALL
            End If
            Return _objectSingle
        End Get
    End Property

    Public Shared ReadOnly Property ObjectFolder As Bitmap
        Get
            If _objectFolder Is Nothing Then
                _objectFolder = My.Resources.OBJECT_FOLDER_SMALL
            End If
            Return _objectFolder
        End Get
    End Property

    Public Shared ReadOnly Property ObjectContainer As Bitmap
        Get
            If _objectContainer Is Nothing Then
                _objectContainer = My.Resources.CONTAINER_SMALL
            End If
            Return _objectContainer
        End Get
    End Property

    ''' <summary>
    ''' Private constructor: the class only exposes shared properties, so no instance can be
    ''' created.
    ''' </summary>
    Private Sub New()
    End Sub

End Class
