' Holds the settings of an identity source entry as raw strings and turns them into typed values
' on demand. The constructor stores the five strings unchanged. The read-only properties parse
' them on every read and cache nothing, so changing a string property changes the derived value at
' once. Parse failures never throw: the level falls back to SemanticLevel.Invalid and both URIs
' fall back to about:blank. Separate validity properties let callers tell a bad value from a
' missing one, while IsValid checks only the key and name.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace TemplateItem
    Public Class AddIdentitySourceToCube
        Inherits CubeItemBase

        ''' <summary>
        ''' The identity source local or global file key
        ''' </summary>
        Public Property IdentitySourceKey As String

        ''' <summary>
        ''' The Name of the Identity Source, Usualy will be displayed to the users
        ''' </summary>
        Public Property Name As String

        ''' <summary>
        ''' Raw level text, which Level parses and IsLevelValid judges.
        ''' </summary>
        Public Property LevelString As String

        Public ReadOnly Property Level As SemanticLevel
            Get
                If Not String.IsNullOrEmpty(LevelString) Then
                    ' Lower-cased and trimmed first, so " PROJECT " maps to SemanticLevel.Project;
                    ' "regional" and "region" both give Regional.
                    Dim levelText As String = LevelString.ToLower.Trim
                    Select Case levelText
                        Case "global"
                            Return SemanticLevel.Global
                        Case "regional", "region"
                            Return SemanticLevel.Regional
                        Case "organization"
                            Return SemanticLevel.Organization
                        Case "project"
                            Return SemanticLevel.Project
                        Case "user"
                            Return SemanticLevel.User
                        Case "adhoc"
                            Return SemanticLevel.Adhoc
                    End Select
                End If
                ' Reached for empty text and for any unrecognised word, so Invalid alone can't
                ' tell a missing level from a wrong one.
                Return SemanticLevel.Invalid
            End Get
        End Property

        ''' <summary>
        ''' True when the level parses or no level text is given; false only for non-empty text that
        ''' Level rejects, e.g. "team".
        ''' </summary>
        Public ReadOnly Property IsLevelValid As Boolean
            Get
                If Level <> SemanticLevel.Invalid Then
                    Return True
                End If
                If Not String.IsNullOrEmpty(LevelString) Then
                    Return False
                End If
                Return True
            End Get
        End Property

        Public Property ReferenceUriString As String
        Public ReadOnly Property ReferenceUri As System.Uri
            Get
                Try
                    If String.IsNullOrEmpty(ReferenceUriString) Then
                        ' Empty text gives about:blank rather than Nothing, and so does any
                        ' exception from the Uri constructor below.
                        Return New System.Uri("About:Blank")
                    End If
                    Dim uriString = ReferenceUriString
                    If uriString.StartsWith("www", StringComparison.OrdinalIgnoreCase) Then
                        uriString = String.Format("http://{0}", uriString)
                    End If
                    Return New System.Uri(uriString)
                Catch ex As Exception
                    Return New System.Uri("About:Blank")
                End Try
            End Get
        End Property

        Public ReadOnly Property IsReferenceUriValid As Boolean
            Get
                If Not String.IsNullOrEmpty(ReferenceUriString) Then
                    Return System.Uri.IsWellFormedUriString(ReferenceUriString, UriKind.RelativeOrAbsolute)
                End If
                Return True
            End Get
        End Property
        Public Property ReferenceBaseUriString As String

        Public ReadOnly Property ReferenceBaseUri As System.Uri
            Get
                Try
                    If String.IsNullOrEmpty(ReferenceBaseUriString) Then
                        Return New System.Uri("About:Blank")
                    Else
                        ' There is no "www" handling here, unlike ReferenceUri: the text must
                        ' already parse as a URI, or the catch returns about:blank.
                        Return New System.Uri(Me.ReferenceBaseUriString)
                    End If
                Catch ex As Exception
                    Return New System.Uri("About:Blank")
                End Try
            End Get
        End Property

        Public ReadOnly Property IsReferenceBaseUriValid As Boolean
            Get
                ' Applies the framework check directly, without the separate branch for empty text
                ' that IsReferenceUriValid has.
                Return System.Uri.IsWellFormedUriString(ReferenceBaseUriString, UriKind.RelativeOrAbsolute)
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' Needs both a non-empty key and a non-empty name; the level and URIs aren't
                ' checked, so an item can be valid while IsLevelValid is false.
                If Not String.IsNullOrEmpty(IdentitySourceKey) Then
                    If Not String.IsNullOrEmpty(Name) Then
                        Return True
                    End If
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Stores the arguments as given; nothing is parsed or checked until the derived properties
        ''' are read.
        ''' </summary>
        Public Sub New(identitySourceKey As String, name As String, levelString As String, referenceUriString As String, referenceBaseUriString As String)
            Me.IdentitySourceKey = identitySourceKey
            Me.Name = name
            Me.LevelString = levelString
            Me.ReferenceUriString = referenceUriString
            Me.ReferenceBaseUriString = referenceBaseUriString
        End Sub
    End Class
End Namespace
