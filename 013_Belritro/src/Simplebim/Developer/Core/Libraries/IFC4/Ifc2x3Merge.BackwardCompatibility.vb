' Two shared methods add IFC2x3 identities to the columns of an IFC4 model, changing each column's
' Identities collection in place. The first visits every column and converts its existing
' identities with the enabled conversions, trying jump, then natural language, then flat, and
' keeps the first result. Errors from the flat conversion are rethrown as a NullReferenceException
' whose message names the table and column. The second looks up the entity tables listed in the
' IFC2x3 inverse dictionary and adds an attribute identity key to each matching inverse column.
#Region "Imports"

Imports BS = Belritro.Simplebim.Developer.Core.DataCube.BaseTypes

Imports DC = Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports DM = Belritro.Simplebim.Developer.Core.DataCube.Diagnostics

Imports AID = Belritro.Simplebim.Developer.Core.DataCube.Identification

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4
    Partial Public Class Ifc2x3Merge

        ''' <summary>
        ''' Adds IFC2x3 column identities, derived from the existing identities of each column,
        ''' to all columns of the model for backward compatibility.
        ''' </summary>
        ''' <param name="model">Model whose columns get the identities.</param>
        ''' <param name="jump">Apply jump identification.</param>
        ''' <param name="naturalLanguage">Apply natural language identification.</param>
        ''' <param name="flat">Apply flattened identification.</param>
        Public Shared Sub AddIfc2x3ColumnIdentitiesForBackwardCompatibility(model As DataCube.DataModel.Model, jump As Boolean, naturalLanguage As Boolean, flat As Boolean)

            For Each table In model.Tables
                For Each column In table.Columns

                    ' Holds the first converted identity; if no conversion succeeds it stays
                    ' Nothing and the column is left unchanged.
                    Dim ncol As AID.IdentityBase = Nothing

                    For Each identity In column.Identities

                        ' The branch order sets the priority: flat is tried only when jump and
                        ' natural language are disabled or fail for this identity. Exit For stops
                        ' at the first success, so the column's later identities are not examined.
                        If jump AndAlso Identities.TryGetIFC2x3JumpIdentity(identity, model, ncol) Then
                            Exit For

                        ElseIf naturalLanguage AndAlso Identities.TryGetIFC2x3NaturalLanguageIdentity(identity, model, ncol) Then
                            Exit For

                        ElseIf flat Then
                            ' Only the flat conversion is wrapped, so errors from the other two
                            ' propagate unchanged.
                            Try
                                If Identities.TryGetIFC2x3FlatIdentity(identity, model, ncol) Then Exit For
                            Catch ex As Exception
                                ' Prefix such as "Walls/Height -> " locates the failing column.
                                Dim msg = table.Name & "/" & column.Name & " -> "
                                ' The checks run in this order and the first match picks the
                                ' message; only the final case includes the original exception's
                                ' message.
                                If identity Is Nothing Then
                                    Throw New NullReferenceException(msg & " has a nonexisting FlatIdentity!")
                                ElseIf identity.SourceKey Is Nothing Then
                                    Throw New NullReferenceException(msg & " has a FlatIdentity (ID=" & identity.Name & ") with nonexisting SourceKey!")
                                ElseIf identity.Metadata Is Nothing Then
                                    Throw New NullReferenceException(msg & " has a FlatIdentity (ID=" & identity.Name & ") with nonexisting Metadata!")
                                ElseIf model Is Nothing Then
                                    Throw New NullReferenceException(msg & "Nonexisting model!")
                                Else
                                    Throw New NullReferenceException(msg & " has a FlatIdentity with error " & ex.Message)
                                End If
                            End Try
                        End If

                    Next

                    ' The Contains check keeps an identity the column already has from being added
                    ' twice.
                    If ncol IsNot Nothing AndAlso Not column.Identities.Contains(ncol) Then
                        column.Identities.Add(ncol)
                    End If

                Next
            Next

        End Sub

        ''' <summary>
        ''' Gives each inverse column of the IFC4 entity tables (Tables.AddInverseAttributesToTables)
        ''' the IFC2x3 identity of the same inverse attribute, so IFC2x3 readers find it too.
        ''' </summary>
        Public Shared Sub MergeIfc2x3InverseColumns(model As DataCube.DataModel.Model)
            For Each entityInverses In Tables.GetIfc2x3InverseDictionary()
                Dim table As DataCube.DataModel.Table = Nothing
                ' Entities with no table in the model are skipped.
                If Not model.Tables.TryGetTable(Identities.GetEntityIdentityKey(entityInverses.Key), table) Then Continue For
                For Each inverse In entityInverses.Value
                    Dim column As DataCube.DataModel.ColumnBase = Nothing
                    ' Inverses whose column is missing from the table are skipped; the added key
                    ' is built from the inverse's base entity and attribute name.
                    If table.TryGetColumn(AttributeIdentities.GetIdentity(attributeIfcName:=inverse.Key, cube:=table.Cube), column) Then
                        column.Identities.Add(IFC2x3.Identities.GetAttributeIdentityKey(inverse.Value.BaseEntity, inverse.Key))
                    End If
                Next
            Next
        End Sub

    End Class
End Namespace
