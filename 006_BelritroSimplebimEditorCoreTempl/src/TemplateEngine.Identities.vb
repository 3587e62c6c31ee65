Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Partial Public Class TemplateEngine

    ''' <summary>
    ''' The item namespace prefixes that can be used when referring to the items in the template.
    ''' </summary>
    Private ReadOnly _itemNamespacePrefixes As Dictionary(Of String, String)

    ''' <summary>
    ''' Tries to find an Identity in a Table.SchemaTable using a string value. 
    ''' </summary>
    ''' <param name="identityName">The name of the identity.</param>
    ''' <param name="table">The schema table.</param>
    ''' <param name="identity">The output identity.</param>
    ''' <returns>Returns True if the identity is successfully found, Otherwise returns false.</returns>
    Private Function TryGetIdentity(identityName As String, table As Table, ByRef identity As IdentityBase) As Boolean

        'The following code checks if name an identity key or an identity name or an alias of an ifc4 identity and returns true if any
        Dim found As Integer = 0

        'First trials:

        'Trying precise by key
        If TryFindIdentity(identityName, table, True, identity) Then
            ' Passing True allows the column-identity name scan after the key lookup, so a key or
            ' an identity name both match here.
            found = 1
        ElseIf TryFindIdentity(identityName, table, False, identity) Then
            found = 2
        Else

            'Then trying ifc4
            Dim ifc4Key As String = String.Empty
            ' The namespace prefix is tried only when the name is not an IFC4 alias. An alias
            ' whose key is missing from the table never reaches the prefix lookup.
            If IFC4.Identities.TryGetIFC4Key(identityName, ifc4Key) Then

                If TryFindIdentity(ifc4Key, table, False, identity) Then
                    found = 3
                End If

            ElseIf _itemNamespacePrefixes.ContainsKey(identityName) Then
                ' Try find using namespace

                If TryFindIdentity(_itemNamespacePrefixes(identityName), table, False, identity) Then
                    found = 4
                End If
            End If

        End If

        ' The values 1 to 4 record which step matched: key or column name, key alone, IFC4 alias,
        ' namespace prefix. Callers only see whether any step matched.
        Return found > 0

    End Function

    ''' <summary>
    ''' Tries to find a column identity in a Table.SchemaTable using a string value. 
    ''' </summary>
    ''' <param name="identityName">The name of the identity.</param>
    ''' <param name="table">The schema table.</param>
    ''' <param name="tryByPrecise">If trying also by the identity names of the columns.</param>
    ''' <param name="identity">The output identity.</param>
    ''' <returns>Returns True if the identity is successfully found, Otherwise returns false.</returns>
    Private Function TryFindIdentity(ByVal identityName As String, ByVal table As Table, ByVal tryByPrecise As Boolean, ByRef identity As IdentityBase) As Boolean

        'If string is only blanks then exit. Otherwise trim the string
        If String.IsNullOrWhiteSpace(identityName) Then Exit Function
        ' On null or blank input the function returns False and leaves identity unchanged.
        ' Trimming lets " Name " match the same key as "Name".
        identityName = identityName.Trim

        Dim identityToReturn As IdentityBase = Nothing

        '1. First detect if this is an identityName
        If table.Cube.Identities.TryGetValue(identityName, identityToReturn) AndAlso table.Columns.Contains(identityToReturn.Key) Then
            identity = identityToReturn
            Return True
        Else

            ' 2 Miss. we will try search for a column, if allowed
            If tryByPrecise Then

                Dim foundIdentity As Boolean = False
                For Each column As ColumnBase In table.Columns
                    For Each identity_ As IdentityBase In CType(column.Identities, IEnumerable(Of IdentityBase))
                        ' The first identity in column order whose trimmed name matches, ignoring
                        ' case in the current culture, wins. Later columns with the same name are
                        ' never returned.
                        If identity_.Name.Trim.Equals(identityName, StringComparison.CurrentCultureIgnoreCase) Then
                            identityToReturn = identity_
                            identity = identityToReturn

                            'ReturnResult.
                            foundIdentity = True

                            ' This leaves only the inner loop. The flag check below then leaves
                            ' the column loop.
                            Exit For
                        End If
                    Next

                    If foundIdentity Then Exit For
                Next


                ' Reached only when the name scan was allowed. Without it a key miss returns
                ' False.
                Return foundIdentity

            End If

            Return False

        End If

    End Function


    ''' <summary>
    ''' Tries to find a <see cref="ColumnView"/> in a <see cref="TableView"/> using a string value. 
    ''' </summary>
    ''' <param name="identityName">The name of the identity.</param>
    ''' <param name="table">The schema table.</param>
    ''' <param name="identity">The output identity.</param>
    ''' <returns>Returns True if the identity is successfully found, Otherwise returns false.</returns>
    Private Function TryGetIdentity(identityName As String, table As TableView, ByRef identity As ColumnView) As Boolean

        'The following code checks if name an identity key or an identity name or an alias of an ifc4 identity and returns true if any
        Dim found As Integer = 0

        'First trials:

        'Trying precise by key
        If TryFindIdentity(identityName, table, True, identity) Then
            found = 1
        ElseIf TryFindIdentity(identityName, table, False, identity) Then
            found = 2
        Else

            'Then trying ifc4
            Dim ifc4Key As String = String.Empty
            If IFC4.Identities.TryGetIFC4Key(identityName, ifc4Key) Then

                If TryFindIdentity(ifc4Key, table, False, identity) Then
                    found = 3
                End If

            ElseIf _itemNamespacePrefixes.ContainsKey(identityName) Then
                ' Try find using namespace

                If TryFindIdentity(_itemNamespacePrefixes(identityName), table, False, identity) Then
                    found = 4
                End If
            End If

        End If

        Return found > 0

    End Function

    ''' <summary>
    ''' Tries to find a <see cref="ColumnView"/> in a <see cref="TableView"/> using a string value. 
    ''' </summary>
    ''' <param name="identityName">The name of the identity.</param>
    ''' <param name="table">The schema table.</param>
    ''' <param name="tryByPrecise">If trying also by the names of the columns.</param>
    ''' <param name="identity">The output identity.</param>
    ''' <returns>Returns True if the identity is successfully found, Otherwise returns false.</returns>
    Private Function TryFindIdentity(ByVal identityName As String, ByVal table As TableView, ByVal tryByPrecise As Boolean, ByRef identity As ColumnView) As Boolean

        'If string is only blanks then exit. Otherwise trim the string
        If String.IsNullOrWhiteSpace(identityName) Then Exit Function
        identityName = identityName.Trim

        Dim identityToReturn As IdentityBase = Nothing

        'There are some cases in which we will try searching the columns by ITEM.NAME (defined in IFC4 documentation, at the start of each identity),
        'In this case we will compare the identity name with the column name.

        '1. First detect if this is an identityName
        If table.ModelView.Cube.Identities.TryGetValue(identityName, identityToReturn) Then

            'Try find the column from the identity.
            Dim foundColumn As ColumnBase = table.ModelTable.Columns(identityToReturn.Key)

            If foundColumn IsNot Nothing Then

                ' Only columns in the view's scope count. A key whose column is out of scope is
                ' treated like a miss and goes on to the name search.
                Dim foundColumnView As ColumnView = table.InScopeColumns(foundColumn.Key)
                If foundColumnView IsNot Nothing Then

                    identity = foundColumnView
                    Return True

                End If

            End If

        End If

        ' 2 Miss. we will try search for a column, if allowed
        If tryByPrecise Then

            ' The search name is upper-cased once here, and each candidate is upper-cased and
            ' trimmed, so the comparison ignores case under the current culture.
            identityName = identityName.ToUpper

            'First trying to compare columns to FULL ITEM.NAMES PREFIXES AND NAMESPACE (As it is defined in IFC4)
            For Each column As ColumnView In table.InScopeColumns
                If column.Name.ToUpper.Trim = identityName Then

                    'ReturnResult.
                    identity = column
                    Return True

                End If

            Next

            'Then trying to compare columns IDENTITY NAMES
            For Each column As ColumnView In table.InScopeColumns
                ' The first in-scope column holding an identity with the matching name is
                ' returned, not the identity itself.
                For Each identity_ As IdentityBase In CType(column.Identities, IEnumerable(Of IdentityBase))
                    If identity_.Name.ToUpper.Trim = identityName Then

                        'ReturnResult.
                        identity = column
                        Return True

                    End If
                Next
            Next

            Return False

        End If

        ' Reached when the key lookup misses and the name scan is not allowed.
        Return False

    End Function

    ''' <summary>
    ''' Tries to find an identity in the cube of a model using a string value. 
    ''' </summary>
    ''' <param name="identityName">The name or key of the identity to find.</param>
    ''' <param name="templateItem">The template item.</param>
    ''' <param name="model">The model.</param>
    ''' <param name="log">If any error is logged.</param>
    ''' <param name="identity">The output identity.</param>
    ''' <returns>True, if the identity is successfully found.</returns>
    Private Function TryGetIdentity(ByVal identityName As String,
                                    ByVal templateItem As TemplateItemBase,
                                    ByVal model As Model,
                                    ByVal log As Boolean,
                                    ByRef identity As IdentityBase) As Boolean

        ' Resolution works on the model's cube, so the result is not limited to any table of the
        ' model.
        Return TryGetIdentity(identityName, templateItem, model.Cube, log, identity)

    End Function

    ''' <summary>
    ''' Tries to find an identity in a Cube using a string value. 
    ''' </summary>
    ''' <param name="identityName">The name or key of the identity to find.</param>
    ''' <param name="templateItem">The template item.</param>
    ''' <param name="cube">The cube.</param>
    ''' <param name="log">If any error is logged.</param>
    ''' <param name="identity">The output identity.</param>
    ''' <returns>True, if the identity is successfully found.</returns>
    Private Function TryGetIdentity(ByVal identityName As String,
                                    ByVal templateItem As TemplateItemBase,
                                    ByVal cube As Cube,
                                    ByVal log As Boolean,
                                    ByRef identity As IdentityBase) As Boolean

        ' The raw name is tried with parameter lookup allowed. The IFC4 key is tried with it
        ' disabled. No namespace prefix step exists for cube lookups.
        If CheckIdentity(identityName, templateItem, cube, True, False, identity) Then
            Return True
        Else

            'Then trying ifc4
            Dim ifc4Key As String = String.Empty
            If IFC4.Identities.TryGetIFC4Key(identityName, ifc4Key) Then

                If CheckIdentity(ifc4Key, templateItem, cube, False, False, identity) Then
                    Return True
                End If

            End If

            If log Then ReportAppError($"Unknown name or identity key: {identityName}", templateItem)
            Return False

        End If

    End Function

    ''' <summary>
    ''' Checks if the exportValue could be a reference to an existing column or cube identity.  
    ''' </summary>
    ''' <param name="exportValue">The String value to check.</param>
    ''' <param name="templateItem">The templateItem.</param>
    ''' <param name="cube">The cube.</param>
    ''' <param name="tryParameter">Try by parameter</param>
    ''' <param name="log">If any error is logged.</param>
    ''' <param name="parameterIdentity">The parameter identity.</param>
    ''' <returns>True if the exportValue is checked successfully, otherwise false.</returns>
    Private Function CheckIdentity(ByVal exportValue As String,
                                   ByVal templateItem As TemplateItemBase,
                                   ByVal cube As Cube,
                                   ByVal tryParameter As Boolean,
                                   ByVal log As Boolean,
                                   ByRef parameterIdentity As IdentityBase) As Boolean

        'Firstly trying with the IDENTITY KEY with original value
        If Helper.TryGetIdentity(exportValue, tryParameter, cube, parameterIdentity) Then
            Return True

        Else

            ' With log set, every failed check writes its own error naming the value it was given.
            If log Then ReportAppError($"Unknown name or identity key: {exportValue}", templateItem)

        End If

        Return False

    End Function

    ''' <summary>
    ''' Trying to get the column identity from name or key (try also in IFC name)
    ''' </summary>
    ''' <param name="exportValue">The name or key of the identity to find.</param>
    ''' <param name="templateItem">The template item.</param>
    ''' <param name="table">The table.</param>
    ''' <param name="log">If any error is logged.</param>
    ''' <param name="parameterIdentity">The parameter identity.</param>
    ''' <returns>True is a column is found for the identity.</returns>
    Private Function TryGetColumnIdentity(ByVal exportValue As String,
                                          ByVal templateItem As TemplateItemBase,
                                          ByVal table As Table,
                                          ByVal log As Boolean,
                                          ByRef parameterIdentity As IdentityBase) As Boolean

        'Firstly trying with the IDENTITY KEY with original value
        If TryGetColumnIdentityInternal(exportValue, table, parameterIdentity) Then
            Return True
        End If

        'Then trying with the IFC4 key
        Dim searchTerm As String = String.Empty
        ' The order is raw value, then IFC4 alias, then namespace prefix. Unlike TryGetIdentity,
        ' the prefix is still tried when an alias exists but its key is not found.
        If IFC4.Identities.TryGetIFC4Key(exportValue, searchTerm) AndAlso TryGetColumnIdentityInternal(searchTerm, table, parameterIdentity) Then
            Return True
        End If

        ' Try get using namespace
        If _itemNamespacePrefixes.ContainsKey(exportValue) AndAlso TryGetColumnIdentityInternal(_itemNamespacePrefixes(exportValue), table, parameterIdentity) Then
            Return True
        End If

        ' One error is logged only after all three steps fail, and it names both the table and the
        ' value as given.
        If log Then ReportAppError(String.Format("{0} does not have a property with this name or identity key: {1}", table.Name, exportValue), templateItem)
        Return False

    End Function

    ''' <summary>
    ''' Trying to get the column identities from name or key (try also in IFC name)
    ''' </summary>
    ''' <param name="identityName">The name or key of the identity to find.</param>
    ''' <param name="templateItem">The template item.</param>
    ''' <param name="table">The table.</param>
    ''' <param name="log">If any error is logged.</param>
    ''' <param name="identities">The found identities.</param>
    ''' <returns>True is a column is found for the identity.</returns>
    Private Function TryGetColumnIdentity(ByVal identityName As String,
                                          ByVal templateItem As TemplateItemBase,
                                          ByVal table As Table,
                                          ByVal log As Boolean,
                                          ByRef identities As HashSet(Of IdentityBase)) As Boolean

        'Firstly trying with the IDENTITY KEY with original value
        If TryGetColumnIdentityInternal(identityName, table, identities) Then
            Return True
        End If

        'Then trying with the IFC4 key
        Dim searchTerm As String = String.Empty
        ' The steps match the single-identity overload. Each step either replaces the set or
        ' leaves it as it was.
        If IFC4.Identities.TryGetIFC4Key(identityName, searchTerm) AndAlso TryGetColumnIdentityInternal(searchTerm, table, identities) Then
            Return True
        End If

        ' Try get using namespace
        If _itemNamespacePrefixes.ContainsKey(identityName) AndAlso TryGetColumnIdentityInternal(_itemNamespacePrefixes(identityName), table, identities) Then
            Return True
        End If

        If log Then ReportAppError(String.Format("{0} does not have a property with this name or identity key: {1}", table.Name, identityName), templateItem)
        Return False

    End Function

    ''' <summary>
    ''' Tries to find a column identity in a Table.SchemaTable using a string value. 
    ''' </summary>
    ''' <param name="identityName">The name of the identity.</param>
    ''' <param name="table">The schema table.</param>
    ''' <param name="identity">The output identity.</param>
    ''' <returns>Returns True if the identity is successfully found, Otherwise returns false.</returns>
    Private Function TryGetColumnIdentityInternal(ByVal identityName As String, ByVal table As Table, ByRef identity As IdentityBase) As Boolean

        ' On null or blank input the function returns False and leaves identity as passed in.
        If String.IsNullOrWhiteSpace(identityName) Then Exit Function
        identityName = identityName.Trim

        '1. First detect if this is an identity key
        If table.Cube.Identities.TryGetValue(identityName, identity) Then
            Return True
        End If

        'Then try to compare columns IDENTITY NAMES
        For Each columnIdentity As IdentityBase In table.Identities.ColumnIdentities
            ' Both sides are lower-cased and trimmed, so the comparison ignores case and
            ' surrounding blanks. The first column identity that matches is returned.
            If columnIdentity.Name.ToLower.Trim = identityName.ToLower.Trim Then

                identity = columnIdentity
                Return True

            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Tries to find the column identities in a Table.SchemaTable using a string value. 
    ''' </summary>
    ''' <param name="identityName">The name of the identity.</param>
    ''' <param name="table">The schema table.</param>
    ''' <param name="identities">The found identities.</param>
    ''' <returns>Returns True if any identity is successfully found, Otherwise returns false.</returns>
    Private Function TryGetColumnIdentityInternal(ByVal identityName As String, ByVal table As Table, ByRef identities As HashSet(Of IdentityBase)) As Boolean

        If String.IsNullOrWhiteSpace(identityName) Then Exit Function
        identityName = identityName.Trim

        'local returning value
        Dim identityToReturn As IdentityBase = Nothing
        Dim found As Boolean = False

        '1. First detect if this is an identity key
        If table.Cube.Identities.TryGetValue(identityName, identityToReturn) Then
            found = True
            ' A key match yields a new set holding exactly that one identity. Any set the caller
            ' passed in is replaced, not extended.
            identities = New HashSet(Of IdentityBase)
            identities.Add(identityToReturn)
            Return found
        End If

        'Then trying to compare columns IDENTITY NAMES
        For Each columnIdentity As IdentityBase In table.Identities.ColumnIdentities
            ' Unlike the single-identity overload, every column identity with a matching name is
            ' collected. For example, two columns both named "Width" both end up in the set.
            If columnIdentity.Name.Trim.Equals(identityName.Trim, StringComparison.CurrentCultureIgnoreCase) Then

                If Not found Then
                    found = True
                    ' The set is created on the first name match only. If nothing matches,
                    ' identities keeps whatever the caller passed in.
                    identities = New HashSet(Of IdentityBase)
                End If

                ' This keeps each identity once if the same identity appears more than once among
                ' the column identities.
                If Not identities.Contains(columnIdentity) Then identities.Add(columnIdentity)

            End If
        Next

        ' True means the set was freshly created and holds at least one identity.
        Return found

    End Function

End Class
