' Holds an immutable four-part version number built from integers, a System.Version or a dotted
' string, and compares instances field by field. Every equality and ordering operator reduces to
' Equals and the > operator, so changing either one changes all comparisons. ToString gives a
' shortened display form, while RawVersion always gives all four parts.
Option Strict On

Public NotInheritable Class Version
    Private ReadOnly _major As Integer
    Private ReadOnly _minor As Integer
    Private ReadOnly _revision As Integer
    Private ReadOnly _build As Integer



    ''' <summary>
    ''' Parameters come in the order major, minor, build, revision, matching System.Version, even
    ''' though the fields are declared with revision before build.
    ''' </summary>
    Public Sub New(major As Integer, minor As Integer, build As Integer, revision As Integer)
        _major = major
        _minor = minor
        _build = build
        _revision = revision
    End Sub
    ''' <summary>
    ''' System.Version reports -1 for Build and Revision when they were not given, so those fields
    ''' can hold -1 here.
    ''' </summary>
    Public Sub New(version As System.Version)
        _major = version.Major
        _minor = version.Minor
        _build = version.Build
        _revision = version.Revision
    End Sub
    ''' <summary>
    ''' Each dot-separated part is parsed on its own, so a part that fails leaves its field at 0;
    ''' for example, "3.x.7" gives 3.0.7.0. Parts beyond the fourth are ignored, and a null or blank
    ''' string gives 0.0.0.0.
    ''' </summary>
    Public Sub New(version As String)
        dim str = version
        _major = 0
        If Not String.IsNullOrWhiteSpace(str) Then
            Dim parts = str.Split(".".ToCharArray())
            _minor = 0
            _build = 0
            _revision = 0
            dim temp as integer
            For i As Integer = 0 To 3
                If parts.Length > i AndAlso Integer.TryParse(parts(i), temp ) Then
                    Select Case i
                        Case 0
                            _major = temp
                        Case 1
                            _minor = temp
                        Case 2
                            _build = temp
                        Case 3
                            _revision = temp
                    End Select
                End If
            Next
        End If
    End Sub

    Public ReadOnly Property Major As Integer
        Get
            Return _major
        End Get
    End Property

    Public ReadOnly Property Minor As Integer
        Get
            Return _minor
        End Get
    End Property

    Public ReadOnly Property Revision As Integer
        Get
            Return _revision
        End Get
    End Property

    Public ReadOnly Property Build As Integer
        Get
            Return _build
        End Get
    End Property

    Public Shadows Function ToString() As String
        Dim result As String

        If Major <> 0 Then
            result = $"{Major}.{Minor}"
            Select Case Build
                Case 0
                    result = $"{result}.{Revision}"
                Case 1
                    result = $"{result}.{Revision}"
                Case 2
                    result = $"{result}.{Revision}"
                Case 3
                    If Revision > 0 Then
                        result = $"{result}.{Revision}"
                    End If
            End Select
        Else
            result = $"{Major}.{Minor}.{Build}.{Revision}"
        End If

        Return result
    End Function

    Public ReadOnly Property RawVersion As String
        Get
            Return $"{Major}.{Minor}.{Build}.{Revision}"
        End Get
    End Property

    ''' <summary>
    ''' Two Nothing values are equal, but Nothing on either side against an instance is unequal,
    ''' because Equals(Version) returns False for Nothing.
    ''' </summary>
    Public Shared Operator =(left As Version, right As Version) As Boolean
        If left Is Nothing Then
            Return right is Nothing
        Else
            Return left.Equals(right)
        End If
    End Operator

    Public Shared Operator <>(left As Version, right As Version) As Boolean
        Return Not (left = right)
    End Operator

    Public Shared Operator >(left As Version, right As Version) As Boolean
        If left.Major > right.Major Then
            Return True
        End If
        If left.Major >= right.Major Then
            If left.Minor > right.Minor Then
                Return True
            End If
            If left.Minor >= right.Minor Then
                If left.Build > right.Build Then
                    Return True
                End If
                If left.Build >= right.Build Then
                    Return left.Revision > right.Revision
                End If
            End If
        End If

        Return False
    End Operator

    Public Shared Operator >=(left As Version, right As Version) As Boolean
        Return left = right OrElse left > right
    End Operator

    Public Shared Operator <=(left As Version, right As Version) As Boolean
        Return left = right OrElse left < right
    End Operator

    ''' <summary>
    ''' Defined as neither equal nor greater, so it relies on = and &gt; staying consistent with
    ''' each other.
    ''' </summary>
    Public Shared Operator <(left As Version, right As Version) As Boolean
        Return Not (left = right OrElse left > right)
    End Operator

    ''' <summary>
    ''' Combines the same four fields that Equals compares, so equal versions always get the same
    ''' hash.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return _major Xor _minor Xor _build Xor _revision
    End Function

    ''' <summary>
    ''' Only a Version can be equal; any other type, or Nothing, gives False.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is Version Then
            Return Equals(DirectCast(obj, Version))
        End If
        Return False
    End Function

    Public Overloads Function Equals(obj As Version) As Boolean
        If obj Is Nothing Then
            Return False
        End If
        Return _major = obj.Major AndAlso _minor = obj.Minor AndAlso _build = obj._build AndAlso
               _revision = obj.Revision
    End Function

End Class
