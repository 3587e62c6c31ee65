' Finds the IFC-version identity of tables and columns, reads a model's IFC version from its
' metadata, adds flat attribute identities, and turns IFC entity and attribute names into readable
' text and descriptions. Version checks rely on IsIfc2x3Identity and IsIfc4Identity. Flat
' identities come from GetFlatAttributeIdentity, either in the IFC2x3 library or in this one.
' GetNaturalLanguageName does the text work for both the entity and the attribute wrappers. The
' description methods look up cube identities by keys built from the same names.
Imports System.Text
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Expressions
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4

    Partial Public Class Identities

        ''' <summary>
        ''' Scans the table's identities in order and returns the first one that belongs to the
        ''' requested version. For IfcVersion.Unknown no case matches, so it returns False and
        ''' leaves result unassigned.
        ''' </summary>
        Public Shared Function TryGetIfcIdentity(ByVal item As Table,
                                                 ByVal version As IfcVersion,
                                                 ByRef result As IdentityBase) As Boolean

            For Each identity In item.Identities
                Select Case version
                    Case IfcVersion.Ifc2x3
                        If IsIfc2x3Identity(identity) Then
                            result = identity
                            Return True
                        End If
                    Case IfcVersion.Ifc4
                        If IsIfc4Identity(identity) Then
                            result = identity
                            Return True
                        End If
                End Select
            Next

            Return False

        End Function

        Public Shared Function TryGetNaturalLanguageIdentity(ByVal item As ColumnBase, ByRef result As IdentityBase) As Boolean

            For Each identity In item.Identities
                ' Matches only on the IFC4 source-key prefix, so a column that has only IFC2x3
                ' identities yields False.
                If identity.SourceKey.StartsWith("http://www.buildingsmart-tech.org/ifc/IFC4/") Then
                    result = identity
                    Return True
                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Checks the ifc2x3 classification, then ifc4. Each block adds at most one flat identity,
        ''' built from the first identity of that version, so a column classified both ways can gain
        ''' two. Returns True when anything was added.
        ''' </summary>
        Public Shared Function TryAddFlatAttributeIdentities(item As ColumnBase) As Boolean

            Dim res As Boolean = False

            If item.Classifications.Contains(Classifications.GetClassification("ifc2x3", item.Cube)) Then
                For Each identity In item.Identities
                    If IsIfc2x3Identity(identity) Then
                        ' IFC2x3 flat identities are built against the model, while IFC4 ones are
                        ' built against the cube.
                        Dim i As IdentityBase = IFC2x3.Identities.GetFlatAttributeIdentity(identity.Name, item.Model)
                        item.Identities.Add(i)
                        res = True
                        ' Leaving the loop right after Add stops enumerating the collection that
                        ' was just changed, and it limits the block to one addition.
                        Exit For
                    End If
                Next
            End If

            If item.Classifications.Contains(Classifications.GetClassification("ifc4", item.Cube)) Then
                ' This scan also sees any identity that the IFC2x3 block just added.
                For Each identity In item.Identities
                    If IsIfc4Identity(identity) Then
                        Dim i As IdentityBase = GetFlatAttributeIdentity(identity.Name, item.Cube)
                        item.Identities.Add(i)
                        res = True
                        Exit For
                    End If
                Next
            End If

            Return res

        End Function

        Public Shared Function GetIfcVersion(item As Model) As IfcVersion

            ' A model the upgrade layer has upgraded (IfcVersion item IFC4) reads IFC4 whatever
            ' flags it kept; otherwise the IFC2x3 check runs first, so both flags report IFC2x3.
            If item.Metadata.ContainsValue(MetadataKeys.IfcVersion, IfcTable.Versions.Ifc4) Then Return IfcVersion.Ifc4
            If item.Metadata.Contains("ifc2x3") Then Return IfcVersion.Ifc2x3
            If item.Metadata.Contains("ifc4") Then Return IfcVersion.Ifc4
            ' When no matching metadata is present the result is Unknown, which TryGetIfcIdentity
            ' never matches.
            Return IfcVersion.Unknown

        End Function

        ''' <summary>
        ''' Splits a camel-case name into lowercase words and keeps the first letter and acronyms as
        ''' they are. Example: "IfcWallStandardCase" with trimIfcPrefix becomes "WallStandardCase".
        ''' At "S" the previous "l" and the next "t" are both lowercase, so " s" is appended; "C" is
        ''' handled the same way, giving "Wall standard case".
        ''' </summary>
        Public Shared Function GetNaturalLanguageName(name As String, trimIfcPrefix As Boolean) As String

            'Trim prefixies
            If trimIfcPrefix AndAlso name.ToUpper.StartsWith("IFC") Then name = name.Substring(3)

            'Return all-uppercase names as they are
            If name = name.ToUpper Then Return name

            ' The prefix test ignores case, so "IFCWALL" is trimmed to "WALL" and returned
            ' unchanged above. From here on each character is judged against its neighbours.
            Dim sb As StringBuilder = New StringBuilder()
            For i = 0 To name.Length - 1

                Dim charx As String = name.Substring(i, 1)
                ' The first character is copied as it is, so the result never starts with a space
                ' and keeps its original case.
                If i = 0 Then
                    sb.Append(charx)
                    Continue For
                End If

                Dim charm1 As String = name.Substring(i - 1, 1)

                'Not a letter like a (_-_) simply append
                If charx.ToLower = charx.ToUpper Then
                    sb.Append(charx)
                    Continue For
                End If

                'If the current char is lowercase simply append
                If charx.ToUpper <> charx Then
                    sb.Append(charx)
                    Continue For
                End If

                'If the char is last
                If i = name.Length - 1 Then
                    sb.Append(charx)
                    Continue For
                End If

                'If the previous char is non-alphabetic simply append
                If charm1.ToLower = charm1.ToUpper Then
                    sb.Append(charx)
                    Continue For
                End If

                'If Next char is Uppercase Then just append
                Dim charp1 As String = name.Substring(i + 1, 1)
                ' Digits and symbols also equal their uppercase form, so an uppercase letter
                ' followed by one of them stays joined. A capital that starts an acronym run, such
                ' as the "T"s in "HTTPServer", also stays joined.
                If charp1.ToUpper = charp1 Then
                    sb.Append(charx)
                    Continue For
                End If

                'If i > 1 and Previous char is uppercase Then just append
                If i > 1 Then
                    ' At this point the previous character is a letter and the next one is
                    ' lowercase. With i = 1, as in "aBc", this block is skipped and the result is
                    ' "a bc".
                    Dim charm2 = name.Substring(i - 1, 1)
                    ' A capital right after another capital stays joined, which keeps acronyms intact.
                    If charm2 = charm2.ToUpper Then
                        sb.Append(charx)
                        Continue For
                    End If
                End If

                'Otherwise Append Space and Lowercase
                sb.Append($" {charx.ToLower}")

            Next

            Return sb.ToString

        End Function

        Public Shared Function GetNaturalLanguageEntityName(ByVal name As String) As String
            ' Entity names lose a leading "Ifc" before conversion.
            Return GetNaturalLanguageName(name, True)
        End Function

        Public Shared Function GetNaturalLanguageAttributeName(entityName As String, attributeName As String) As String
            ' Attribute names are converted without trimming a leading "Ifc".
            Return GetNaturalLanguageName(attributeName, False)
        End Function

        Public Shared Function GetNaturalLanguageEntityDescription(name As String, cube As Cube) As String

            ' Looks up the entity in the cube's identities by its entity key. A missing entry
            ' gives an empty string instead of Nothing.
            Dim identity As IdentityBase = cube.Identities.Item(GetEntityIdentityKey(name))
            If identity Is Nothing Then
                Return String.Empty
            Else
                Return identity.Description
            End If

        End Function

        Public Shared Function GetNaturalLanguageAttributeDescription(entityName As String, attributeName As String, cube As Cube) As String

            ' Works like the entity lookup, but the key is built from the entity and attribute
            ' names together. A missing entry also gives an empty string.
            Dim identity As IdentityBase = cube.Identities.Item(GetAttributeIdentityKey(entityName, attributeName))
            If identity Is Nothing Then
                Return String.Empty
            Else
                Return identity.Description
            End If

        End Function

    End Class

End Namespace
