' Defines the payloads passed to handlers of data-model notifications about tables, their
' classifications and identities, and row groups. Each class takes its values through a Friend
' constructor, so only code in the same assembly can create them, and exposes them through
' read-only properties. The table classes store exactly the references they are given, with no
' checks, so a Nothing argument reaches the handler unchanged. The row-group classes inherit the
' group from RowGroupEventArgsBase and add at most one extra value.
Namespace DataModel
    ''' <summary>
    ''' Carries only the removed classification and no group or table reference, so handlers get
    ''' nothing else from this object.
    ''' </summary>
    Public Class RowGroupCategoryRemovedEventArgs
        Inherits EventArgs
        Private _classification As Identification.ClassificationBase

        ''' <summary>
        ''' Stores the reference as given; the property below returns that same instance.
        ''' </summary>
        Friend Sub New(classification As Identification.ClassificationBase)
            _classification = classification
        End Sub

        Public ReadOnly Property Classification As Identification.ClassificationBase
            Get
                Return _classification
            End Get
        End Property
    End Class

    Partial Public Class RowGroupClassificationChangedEventArgs
        Inherits RowGroupEventArgsBase

        Private _oldClassification As Identification.ClassificationBase

        ''' <summary>
        ''' Adds the earlier classification to the group that RowGroupEventArgsBase already holds.
        ''' </summary>
        Public ReadOnly Property OldClassification As Identification.ClassificationBase
            Get
                Return _oldClassification
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Carries no data beyond the group, so the event type alone tells a handler which change
    ''' happened.
    ''' </summary>
    Public Class RowGroupCollectRowsFromChildGroupsChangedEventArgs
        Inherits RowGroupEventArgsBase

        ''' <summary>
        ''' Only forwards the group to the base constructor; the body adds nothing.
        ''' </summary>
        Friend Sub New(group As RowGroupBase)
            MyBase.New(group)

        End Sub
    End Class

    ''' <summary>
    ''' Like the class above, it carries only the group and has no extra fields.
    ''' </summary>
    Public Class RowGroupReplacedEventArgs
        Inherits RowGroupEventArgsBase
        Friend Sub New(group As RowGroupBase)
            MyBase.New(group)
        End Sub
    End Class

    Public Class TableAddedEventArgs
        Inherits EventArgs
        Private _table As Table

        ''' <summary>
        ''' Keeps the added table instance itself, so handlers can read its members directly.
        ''' </summary>
        Friend Sub New(item As Table)
            _table = item
        End Sub

        Public ReadOnly Property Table As Table
            Get
                Return _table
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Pairs the table with the classification added to it, so one handler can serve many tables.
    ''' </summary>
    Public Class TableClassificationAddedEventArgs
        Inherits EventArgs
        Private _table As Table
        Private _classification As Identification.ClassificationBase

        Friend Sub New(item As Table, classification As Identification.ClassificationBase)
            _table = item
            _classification = classification
        End Sub

        Public ReadOnly Property Table As Table
            Get
                Return _table
            End Get
        End Property

        Public ReadOnly Property Classification As Identification.ClassificationBase
            Get
                Return _classification
            End Get
        End Property
    End Class

    Public Class TableClassificationRemovedEventArgs
        Inherits EventArgs
        Private _table As Table
        Private _classification As Identification.ClassificationBase

        ''' <summary>
        ''' Stores the table and the removed classification in the order they are passed.
        ''' </summary>
        Friend Sub New(item As Table, classification As Identification.ClassificationBase)
            _table = item
            _classification = classification
        End Sub

        Public ReadOnly Property Table As Table
            Get
                Return _table
            End Get
        End Property

        Public ReadOnly Property Classification As Identification.ClassificationBase
            Get
                Return _classification
            End Get
        End Property

    End Class

    Public Class TableIdentityAddedEventArgs
        Inherits EventArgs
        Private _table As Table
        Private _identity As Identification.IdentityBase

        ''' <summary>
        ''' Stores the table and the identity it gained, both as given.
        ''' </summary>
        Friend Sub New(item As Table, identity As Identification.IdentityBase)
            _table = item
            _identity = identity
        End Sub

        Public ReadOnly Property Table As Table
            Get
                Return _table
            End Get
        End Property

        Public ReadOnly Property Identity As Identification.IdentityBase
            Get
                Return _identity
            End Get
        End Property
    End Class

    Public Class TableIdentityRemovedEventArgs
        Inherits EventArgs
        Private _table As Table
        Private _identity As Identification.IdentityBase

        Friend Sub New(item As Table, identity As Identification.IdentityBase)
            _table = item
            _identity = identity
        End Sub

        Public ReadOnly Property Table As Table
            Get
                Return _table
            End Get
        End Property

        Public ReadOnly Property Identity As Identification.IdentityBase
            Get
                Return _identity
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Unlike the other table events, this one carries only a TableKey and not a Table, so handlers
    ''' must identify the removed table by its key.
    ''' </summary>
    Public Class TableRemovedEventArgs
        Inherits EventArgs
        Private _tableKey As Identification.TableKey

        Friend Sub New(key As Identification.TableKey)
            _tableKey = key
        End Sub

        Public ReadOnly Property TableKey As Identification.TableKey
            Get
                Return _tableKey
            End Get
        End Property
    End Class

End Namespace
