' Describes a template group whose membership is set by an ordered list of property-value parts,
' along with its name, rule-based and temporary flags, optional parent group and optional
' category. The constructor fixes all of this metadata and starts with an empty part list, which
' is then filled through Parts. The read-only properties only inspect that list. They check
' validity, check whether the parts share one kind of and/or logic or the same tables, and split
' the parts into runs joined by and logic.
Namespace TemplateItem

  Public Class DefineGroupBasedOnPropertyValues
    Inherits GroupItemBase

#Region " Declarations "

    Private m_GroupName As String
    Private m_IsRuleBased As Boolean
    Private m_IsTemporary As Boolean

    Private m_ParentGroup As String

    '#################################################################
    '# Categorie für Gruppierung
    '#################################################################

    Private m_GroupCategorie As String

    ''' <summary>
    ''' Created once in the constructor and returned as is by Parts, so parts added through that
    ''' property change this group directly.
    ''' </summary>
    Private m_Parts As List(Of DefineGroupBasedOnPropertyValuesPart)

#End Region ' Declarations

#Region " Properties "

    Public ReadOnly Property GroupName() As String
      Get
        Return m_GroupName
      End Get
    End Property

    Public ReadOnly Property IsAutoGroup() As Boolean
      Get
        ' The comparison ignores case, so "[auto]" also counts as an auto group, and a Nothing
        ' name yields False.
        Return String.Equals(m_GroupName, "[AUTO]", System.StringComparison.InvariantCultureIgnoreCase)
      End Get
    End Property

    Public ReadOnly Property IsRuleBased() As Boolean
      Get
        Return m_IsRuleBased
      End Get
    End Property

    Public ReadOnly Property IsTemporaryGroup() As Boolean
      Get
        Return m_IsTemporary
      End Get
    End Property

    Public ReadOnly Property HasParentGroup() As Boolean
      Get
        Return Not String.IsNullOrEmpty(m_ParentGroup)
      End Get
    End Property
    Public ReadOnly Property ParentGroup() As String
      Get
        Return m_ParentGroup
      End Get
    End Property

    Public ReadOnly Property HasGroupCategory() As Boolean
      Get
        Return Not String.IsNullOrEmpty(m_GroupCategorie)
      End Get
    End Property
    Public ReadOnly Property GroupCategory() As String
      Get
        Return m_GroupCategorie
      End Get
    End Property

    Public ReadOnly Property Parts() As List(Of DefineGroupBasedOnPropertyValuesPart)
      Get
        Return m_Parts
      End Get
    End Property

    Public Overrides ReadOnly Property IsValid() As Boolean
      Get

        Dim bIsValid As Boolean

        ' This Do block runs exactly once, and each Exit Do jumps straight to the return with
        ' bIsValid still False.
        Do

          ' A group with no parts is invalid even if it has a name, so an empty template never
          ' passes.
          If String.IsNullOrEmpty(Me.GroupName) OrElse Me.Parts.Count = 0 Then
            bIsValid = False
            Exit Do
          End If

          '#################################################################
          '# Validate Parts
          '#################################################################

          For Each Part As DefineGroupBasedOnPropertyValuesPart In Me.Parts
            If Not Part.IsValid Then
              bIsValid = False
              Exit Do
            End If
          Next

          bIsValid = True

        Loop While False

        Return bIsValid

      End Get
    End Property

    Public ReadOnly Property UsesOnlyAndLogic() As Boolean
      Get

        ' With no parts this returns True, and so does UsesOnlyOrLogic, so both can be True at
        ' once for an empty group.
        For Each Part As DefineGroupBasedOnPropertyValuesPart In m_Parts
          If Not Part.UseAndLogic Then
            Return False
          End If
        Next

        Return True

      End Get
    End Property

    Public ReadOnly Property UsesOnlyOrLogic() As Boolean
      Get

        For Each Part As DefineGroupBasedOnPropertyValuesPart In m_Parts
          If Part.UseAndLogic Then
            Return False
          End If
        Next

        Return True

      End Get
    End Property

    ''' <summary>
    ''' The UseAndLogic flag of each part decides whether the next part joins the current run. For
    ''' example, A(and), B(or), C(and), D gives [[A,B],[C,D]]: B joins because A uses and, C starts
    ''' a new run because B does not, and the last part's own flag never matters. With no parts the
    ''' result holds a single Nothing entry.
    ''' </summary>
    Public ReadOnly Property AndPartGroups() As List(Of List(Of DefineGroupBasedOnPropertyValuesPart))
      Get
        Dim ret As List(Of List(Of DefineGroupBasedOnPropertyValuesPart))

        Dim prevPart As DefineGroupBasedOnPropertyValuesPart = Nothing
        Dim list As List(Of DefineGroupBasedOnPropertyValuesPart) = Nothing

        ret = New List(Of List(Of DefineGroupBasedOnPropertyValuesPart))
        For Each part In m_Parts

          If prevPart Is Nothing Then

            list = New List(Of DefineGroupBasedOnPropertyValuesPart)
            list.Add(part)

          ElseIf prevPart.UseAndLogic Then

            list.Add(part)

          Else

            ret.Add(list)
            list = New List(Of DefineGroupBasedOnPropertyValuesPart)
            list.Add(part)

          End If

          prevPart = part

        Next
        ret.Add(list)

        Return ret

      End Get
    End Property

    ''' <summary>
    ''' Compares the AndOr text of every part with that of the first part, rather than the
    ''' UseAndLogic flag the UsesOnly properties read. No parts or one part gives True.
    ''' </summary>
    Public ReadOnly Property AllPartsUseSameLogic() As Boolean
      Get

        Dim curAndOr As String
        Dim isFirst As Boolean

        curAndOr = Nothing
        isFirst = True

        If m_Parts.Count = 1 Then

          Return True

        Else

          For Each part In m_Parts

            If isFirst Then
              curAndOr = part.AndOr
            Else
              If Not part.AndOr = curAndOr Then
                Return False
              End If
            End If
            isFirst = False

          Next

        End If

        Return True

      End Get
    End Property

    ''' <summary>
    ''' Every other part must list as many tables as the first part, and each of the first part's
    ''' tables must appear in it, so order does not matter. For example, [A,B] and [B,A] match, but
    ''' [A,B] and [A,B,C] do not.
    ''' </summary>
    Public ReadOnly Property AllPartsUseSameTables() As Boolean
      Get

        Dim firstTables As List(Of String) = Nothing

        Dim isFirst As Boolean = True

        If m_Parts.Count > 1 Then

          For Each part In m_Parts
            If isFirst Then
              firstTables = part.TableKeysOrNames
            Else
              If part.TableKeysOrNames.Count = firstTables.Count Then
                For Each table In firstTables
                  If Not part.TableKeysOrNames.Contains(table) Then
                    Return False
                  End If
                Next
              Else
                Return False
              End If
            End If
            isFirst = False
          Next
        End If

        Return True

      End Get
    End Property

    ''' <summary>
    ''' Stops at the first part that has a query, and returns False when there are no parts.
    ''' </summary>
    Public ReadOnly Property SomePartsHaveQueries() As Boolean
      Get
        For Each part In Me.Parts
          If part.HasQuery Then
            Return True
          End If

        Next
        Return False

      End Get
    End Property

#End Region ' Properties


    ''' <summary>
    ''' A parent group or category given as Nothing or empty is treated as absent by HasParentGroup
    ''' and HasGroupCategory.
    ''' </summary>
    Public Sub New(groupName As String, isRuleBased As Boolean, isTemporary As Boolean, parentGroup As String, groupCategory As String)
        m_GroupName = groupName
        m_IsRuleBased = isRuleBased
        m_IsTemporary = isTemporary
        m_ParentGroup = parentGroup
        m_GroupCategorie = groupCategory
        m_Parts = New List(Of DefineGroupBasedOnPropertyValuesPart)
    End Sub
  End Class
End Namespace
