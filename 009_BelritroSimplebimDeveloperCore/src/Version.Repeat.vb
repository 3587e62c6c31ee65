''' <summary>
''' Holds a four-part version number with value semantics: equality, hashing and ordering use Major,
''' Minor, Build and Revision, in that order of weight. ToString builds display text whose shape
''' depends on Major and Build, while RawVersion always formats all four parts. Only = and &gt;
''' compare the fields; &gt;=, &lt;= and &lt; are derived from them.
''' </summary>
Public NotInheritable Class Version

#Region "Fields"

  Private mMajor As Int32
  Private mMinor As Int32
  Private mRevision As Int32
  Private mBuild As Int32

#End Region

#Region "Construction"

  Public Sub New(major As Int32, minor As Int32, build As Int32, revision As Int32)

    mMajor = major
    mMinor = minor
    mBuild = build
    mRevision = revision

  End Sub

  ''' <summary>
  ''' System.Version reports -1 for an unset Build or Revision, and this constructor keeps those
  ''' values as they are. With Build -1 and a nonzero Major, ToString matches no build case and
  ''' returns only the Major/Minor text.
  ''' </summary>
  Public Sub New(version As System.Version)

    mMajor = version.Major
    mMinor = version.Minor
    mBuild = version.Build
    mRevision = version.Revision

  End Sub

#End Region

#Region "Properties"

  Public ReadOnly Property Major As Int32
    Get
      Return mMajor
    End Get
  End Property

  Public ReadOnly Property Minor As Int32
    Get
      Return mMinor
    End Get
  End Property

  Public ReadOnly Property Revision As Int32
    Get
      Return mRevision
    End Get
  End Property

  Public ReadOnly Property Build As Int32
    Get
      Return mBuild
    End Get
  End Property

#End Region

#Region "Methods"

  Public Overrides Function ToString() As String

    Dim result As String
    Select Case Me.Major
      ' A zero Major shows all four parts; otherwise Build chooses the stored pattern that appends
      ' Revision to the Major/Minor text.
      Case 0
        result = String.Format(Strings.c(4738), Me.Major, Me.Minor, Me.Build, Me.Revision)
      Case Else
        result = String.Format(Strings.c(4798), Me.Major, Me.Minor)
        Select Case Me.Build
          Case 0
            result = String.Format(Strings.c(4816), result, Me.Revision)
          Case 1
            result = String.Format(Strings.c(4844), result, Me.Revision)
          Case 2
            result = String.Format(Strings.c(4870), result, Me.Revision)
          Case 3
            If Me.Revision > 0 Then
              result = String.Format(Strings.c(4892), result, Me.Revision)
            End If
        End Select
    End Select

    Return result

  End Function

  Public ReadOnly Property RawVersion As String
    Get
      Return String.Format(Strings.c(4914), Me.Major, Me.Minor, Me.Build, Me.Revision)
    End Get
  End Property


#Region "Operators"

  Public Shared Operator =(left As Version, right As Version) As Boolean

    ' Two Nothing operands are equal; a Nothing left operand with a non-Nothing right operand is
    ' not.
    If left Is Nothing Then
      Return right Is Nothing
    End If

    Return left.Equals(right)

  End Operator

  Public Shared Operator <>(left As Version, right As Version) As Boolean

    Return Not (left = right)

  End Operator

  Public Shared Operator >(left As Version, right As Version) As Boolean

    If left.Major > right.Major Then Return True
    If left.Major < right.Major Then Return False
    If left.Minor > right.Minor Then Return True
    If left.Minor < right.Minor Then Return False
    If left.Build > right.Build Then Return True
    If left.Build < right.Build Then Return False
    If left.Revision > right.Revision Then Return True
    Return False

  End Operator

  Public Shared Operator >=(left As Version, right As Version) As Boolean

    Return (left = right) OrElse (left > right)

  End Operator

  Public Shared Operator <=(left As Version, right As Version) As Boolean

    ' Relies on <, which is Not >=, so the chain ends in = and > without looping.
    Return (left = right) OrElse (left < right)

  End Operator

  Public Shared Operator <(left As Version, right As Version) As Boolean

    Return Not (left >= right)

  End Operator

#End Region

#Region "Overridden: Object"

  Public Overrides Function GetHashCode() As Int32
    Return Me.mMajor Xor Me.mMinor Xor Me.mBuild Xor Me.mRevision
  End Function

  Public Overrides Function Equals(obj As Object) As Boolean

    Dim version As Version = TryCast(obj, Version)
    If version IsNot Nothing Then Return Me.Equals(version)
    ' Any other argument, including Nothing, goes to Object.Equals, which compares references and
    ' so returns False here.
    Return MyBase.Equals(obj)

  End Function

  Public Overloads Function [Equals](obj As Version) As Boolean

    If obj Is Nothing Then Return False
    If Me.mMajor <> obj.Major Then Return False
    If Me.mMinor <> obj.Minor Then Return False
    If Me.mBuild <> obj.Build Then Return False
    If Me.mRevision <> obj.Revision Then Return False
    Return True

  End Function

#End Region

#End Region

End Class
