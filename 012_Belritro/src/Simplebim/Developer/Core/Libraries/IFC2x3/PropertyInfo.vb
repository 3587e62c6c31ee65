' Holds the descriptors of one property: its parent entity, property set, property name, type name
' and column type. All are strings set once by the constructor and exposed only through read-only
' properties.
Namespace simplebim.Developer.Core.Libraries.IFC2x3

Public Class PropertyInfo

    ''' <summary>
    ''' Each argument is stored exactly as passed, with no validation or parsing. ColumnType stays a
    ''' plain string here, and Nothing stays Nothing.
    ''' </summary>
    Public Sub New(parentEntityName As String, propertySetName As String, propertyName As String, typeName As String, columnType As String)
        m_ParentEntityName = parentEntityName
        m_PropertySetName = propertySetName
        m_PropertyName = propertyName
        m_TypeName = typeName
        m_ColumnType = columnType
    End Sub

    Public ReadOnly Property ParentEntityName() As String
        Get
            Return m_ParentEntityName
        End Get
    End Property

    Public ReadOnly Property PropertySetName() As String
        Get
            Return m_PropertySetName
        End Get
    End Property

    Public ReadOnly Property PropertyName() As String
        Get
            Return m_PropertyName
        End Get
    End Property

    Public ReadOnly Property TypeName() As String
        Get
            Return m_TypeName
        End Get
    End Property

    Public ReadOnly Property ColumnType() As String
        Get
            Return m_ColumnType
        End Get
    End Property

    Dim m_ParentEntityName As String
    Dim m_PropertySetName As String
    Dim m_PropertyName As String
    Dim m_TypeName As String
    Dim m_ColumnType As String

End Class

End Namespace
