Option Strict Off
Option Explicit On

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Libraries.IFC2x3

    Partial Public Class Identities

        ''' <summary>
        ''' Gets the name, optionally without the 'Ifc' prefix, in proper case
        ''' </summary>
        Public Shared Function GetPlainName(ByVal name As String, ByVal trimIfcPrefix As Boolean) As String
            ' Substring(3) drops exactly three characters, so the looked-up prefix must be three
            ' characters long. Because the name is upper-cased before the test, the prefix only
            ' matches if it is upper case.
            If trimIfcPrefix AndAlso name.ToUpper.StartsWith(StringLib.GetString(310538)) Then name = name.Substring(3)

            ' Names with no lower-case letters come back unchanged. This covers pure
            ' abbreviations, names without letters, and the empty string. A Nothing name throws on
            ' ToUpper.
            If name = name.ToUpper Then
                Return name
            Else
                Dim sb As New System.Text.StringBuilder
                Dim c, pc, nc As String
                For i As Integer = 0 To name.Length - 1
                    c = name.Substring(i, 1)

                    If i = 0 Then
                        sb.Append(c)
                    Else
                        pc = name.Substring(i - 1, 1)

                        ' A character whose upper and lower forms are equal is not a letter, so
                        ' digits and symbols are copied as they are.
                        If Not c.ToLower = c.ToUpper Then
                            If c.ToUpper = c Then
                                If i = name.Length - 1 Then
                                    'add last capital
                                    sb.Append(c)
                                Else
                                    If pc.ToLower = pc.ToUpper Then
                                        'if previous is not a letter: do not add space
                                        sb.Append(c)
                                    Else
                                        nc = name.Substring(i + 1, 1)
                                        ' Non-letters also pass this test, so a capital followed
                                        ' by a digit counts as the start of an abbreviation.
                                        If nc.ToUpper = nc Then
                                            'next char is upper
                                            'since we are at capital, next pc has not been lower
                                            'hence we are at start of abbreviation
                                            'do not add space
                                            sb.Append(c)
                                        Else
                                            ' The i > 1 guard sends a capital in second place to
                                            ' the separator format. For "DoorStyle", the "S"
                                            ' follows the lower-case "r", so it is lowered and
                                            ' passed through the separator format.
                                            If i > 1 AndAlso pc = pc.ToUpper Then
                                                'this one is uppercase and the next lower, but previous was uppercase too
                                                'this means we are at the end of an abbreviation
                                                'do not add space
                                                sb.Append(c)
                                            Else
                                                'start of normal word 
                                                sb.Append(String.Format(StringLib.GetString(310548), c.ToLower))
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                'just add the normal lowercase char
                                sb.Append(c)
                            End If
                        Else
                            'just add rest of string
                            sb.Append(c)
                        End If
                    End If
                Next
                Return sb.ToString
            End If
        End Function

        Private Shared Function ApplyNamePrefix(ByVal value As String, ByVal prefix As String) As String
            ' One specific value always maps to a fixed result, whatever the prefix.
            Select Case value
                Case StringLib.GetString(22492)
                    Return StringLib.GetString(310560)
                Case Else
                    ' In VB, Nothing = String.Empty is True, so a Nothing prefix also takes the
                    ' format without a prefix.
                    If prefix = String.Empty Then
                        Return String.Format(StringLib.GetString(188), value)
                    Else
                        Return String.Format(StringLib.GetString(311104), prefix, value)
                    End If
            End Select
        End Function

    End Class

    ''' <summary>
    ''' The constructor is private. All work is done through the shared method.
    ''' </summary>
    Public Class Inverse

        Private Sub New()

        End Sub


        ''' <summary>
        ''' For each entity in the inverse dictionary that has a table, one column is added per
        ''' inverse attribute. The column points at the entity that holds the forward attribute.
        ''' </summary>
        Public Shared Sub AddInverseColumns(ByVal model As DataModel.Model)

            'Since there is multilevel inheritance in IFC,
            'some classes count double in the entity hierarchy,
            'so applying the inverses for every one of those may lead to duplicate or even triple (or more) values of inverses
            'globally select the base classes for the root entities


            Dim cls As ClassificationBase
            Dim iden As IdentityBase

            'add an inverse column group classification
            Dim classification As NamedClassification = Classifications.GetExpressInverseClassification(model)
            Dim semclass As SemanticClassification = DC.Classifications.GetClassificationIdentity(StringLib.GetString(340646), model)

            Dim inverseDictionary As Dictionary(Of String, Dictionary(Of String, InverseItem)) = Tables.GetInverseDictionary

            For Each InverseEntry As KeyValuePair(Of String, Dictionary(Of String, InverseItem)) In inverseDictionary

                Dim EntityKey As String = Identities.GetEntityIdentityKey(InverseEntry.Key)
                ' Inverse entries for entities without a table in this model are skipped.
                If model.Tables.Contains(EntityKey) Then
                    Dim Table As Table = model.Tables.Item(EntityKey)
                    For Each Entry As KeyValuePair(Of String, InverseItem) In InverseEntry.Value
                        Dim AttributeName As String = Entry.Key
                        Dim InverseItem As InverseItem = Entry.Value
                        Dim BaseEntity As String = InverseItem.BaseEntity
                        Dim InverseEntity As String = InverseItem.InverseEntity
                        Dim AttributeOnInverseEntity As String = InverseItem.AttributeOnInverseEntity
                        Dim Column As ColumnBase

                        'look up the classification for the superentities and the identity

                        cls = model.Cube.Classifications.Item(Classifications.GetInheritanceHierarchyKey(InverseEntity))
                        iden = model.Cube.Identities.Item(Identities.GetEntityIdentityKey(InverseEntity))
                        Dim inviden As IdentityBase = model.Cube.Identities.Item(Identities.GetAttributeIdentityKey(InverseEntity, AttributeOnInverseEntity))



                        'load expres identities
                        Dim expressIdentity As SemanticIdentity = Identities.GetAttributeIdentity(BaseEntity, AttributeName, "", model)

                        ' The inheritance classification is preferred so that the column can point
                        ' at rows of any subentity table. The single entity identity is the
                        ' fallback when no hierarchy exists.
                        If Not cls Is Nothing Then
                            Column = Table.Columns.Add(expressIdentity, cls, inviden)
                        Else
                            Column = Table.Columns.Add(expressIdentity, iden, inviden)
                        End If

                        'classify new column
                        Column.Classifications.Add(classification)
                        Column.Classifications.Add(semclass)

                    Next
                End If
            Next

        End Sub


    End Class


    ''' <summary>
    ''' This is an immutable record of one inverse attribute. BaseEntity declares it, InverseEntity
    ''' is the entity it points to, and AttributeOnInverseEntity is the forward attribute on that
    ''' entity.
    ''' </summary>
    Public Class InverseItem

        Private _BaseEntity As String
        Private _InverseEntity As String
        Private _AttributeOnInverseEntity As String
        Private _IsList As Boolean

        Public Sub New(ByVal BaseEntity As String, ByVal InverseEntity As String, ByVal AttributeOnInverseEntity As String, ByVal IsList As Boolean)
            _BaseEntity = BaseEntity
            _InverseEntity = InverseEntity
            _AttributeOnInverseEntity = AttributeOnInverseEntity
            _IsList = IsList
        End Sub

        Public ReadOnly Property BaseEntity As String
            Get
                Return _BaseEntity
            End Get
        End Property

        Public ReadOnly Property InverseEntity As String
            Get
                Return _InverseEntity
            End Get
        End Property

        Public ReadOnly Property AttributeOnInverseEntity As String
            Get
                Return _AttributeOnInverseEntity
            End Get
        End Property

        Public ReadOnly Property IsList As Boolean
            Get
                Return _IsList
            End Get
        End Property

    End Class

    Public Class Jump

        Private Sub New()

        End Sub

        ''' <summary>
        '''Add relating and related columns to all connecting tables where the attribute is not null.
        ''' It will fill the new column of every row connecting to value of the old column, if the attribute is not null.
        ''' It will only change reference lists, try to fix individual relations 
        ''' </summary>
        ''' <remarks>It will add new columns of aggregation method 'concatenate'. </remarks>
        Public Shared Sub AddJumpColumns(ByVal model As DataModel.Model)

            Dim connectingTable As Table
            Dim connectingRow As Row
            Dim column As ColumnBase
            Dim relatingColumn As ColumnBase
            Dim values As CellValues.ReferenceValueList


            Dim semanticClassification As SemanticClassification = DC.Classifications.GetClassificationIdentity(StringLib.GetString(340676), model)
            Dim jumpClass As SemanticClassification = DC.Classifications.GetClassificationIdentity(StringLib.GetString(340702), model)

            Dim relAttributeDictionary As Dictionary(Of String, String) = Tables.GetRelAttributeDictionary
            Dim relRelatingDictionary As Dictionary(Of String, String) = Tables.GetRelRelatingDictionary
            ' Entity names are turned into table keys here, so the lookups by ar.Table.Key further
            ' down only ever match tables in this model. Entities without a table are dropped.
            ' Dictionary.Add throws if two entity names resolve to the same table.
            Dim relRelatingDictionaryT As New Dictionary(Of Identification.TableKey, String)
            For Each entry As KeyValuePair(Of String, String) In relRelatingDictionary
                connectingTable = model.Tables.Item(Identities.GetEntityIdentityKey(entry.Key))
                'connectingTable is nothing when ifcrelnests is added as a reference item.
                If connectingTable IsNot Nothing Then
                    relRelatingDictionaryT.Add(connectingTable.Key, Identities.GetEntityIdentityKey(entry.Value))
                End If
            Next

            Dim relRelatedDictionary As Dictionary(Of String, String) = Tables.GetRelRelatedDictionary
            Dim relRelatedDictionaryT As New Dictionary(Of Identification.TableKey, String)
            For Each entry As KeyValuePair(Of String, String) In relRelatedDictionary
                connectingTable = model.Tables.Item(Identities.GetEntityIdentityKey(entry.Key))
                If connectingTable IsNot Nothing Then
                    relRelatedDictionaryT.Add(connectingTable.Key, Identities.GetEntityIdentityKey(entry.Value))
                End If
            Next

            For Each entry As KeyValuePair(Of String, String) In relAttributeDictionary
                'if the attribute of the connecting row is null than leave the cell blank
                'if the attribute is filled than fill old column of all rows with the value of the attribute 
                Dim key() As String = entry.Key.Split("|")
                Dim table As String = key(0)
                Dim attribute As String = key(1)
                Dim jumpAttributeIdentity As Identification.SemanticIdentity = Identities.GetJumpAttributeIdentity(table, attribute, entry.Value, model)

                Dim hasClassification As Boolean
                ' pickClassification and pickIdentity are read only when their flag is True, since
                ' they are left unset otherwise.
                Dim pickClassification As ClassificationKey
                Dim clsKey As String = Classifications.GetInheritanceHierarchyKey(table)
                If model.Cube.Classifications.Contains(clsKey) Then
                    pickClassification = model.Cube.Classifications.Item(clsKey).Key
                    hasClassification = True
                Else
                    hasClassification = False
                End If

                Dim hasIdentity As Boolean
                Dim pickIdentity As Identification.IdentityKey
                Dim idenKey As String = Identities.GetEntityIdentityKey(table)
                If model.Cube.Identities.Contains(idenKey) Then
                    pickIdentity = model.Cube.Identities.Item(idenKey).Key
                    hasIdentity = True
                Else
                    hasIdentity = False
                End If

                For Each table2 As Table In model.Tables

                    ' Either test alone is enough. Membership in the inheritance hierarchy covers
                    ' subentity tables, and the identity covers the entity's own table.
                    Dim canContainAttribute As Boolean = False
                    If hasClassification Then
                        If table2.Classifications.Contains(pickClassification) Then
                            canContainAttribute = True
                        End If
                    End If
                    If hasIdentity Then
                        If table2.Identities.Contains(pickIdentity) Then
                            canContainAttribute = True
                        End If
                    End If

                    'table2 can contain the attribute of the relationship
                    'check if table 2 does  not contain it, before adding it
                    If canContainAttribute AndAlso Not table2.Columns.Contains(jumpAttributeIdentity.Key) Then

                        'classify the attribute column as jump
                        Dim attributeKey As String = Identities.GetAttributeIdentityKey(table, attribute)
                        ' This assumes every qualifying table already has the relationship
                        ' attribute column. That column is also tagged as jump, so both the source
                        ' and the derived column carry the mark.
                        relatingColumn = table2.Columns(attributeKey)
                        relatingColumn.Classifications.Add(jumpClass)

                        ' DOTTED and JUMP are combined as flags, which is why CInt is needed
                        ' before Or.
                        column = table2.Columns.Add(jumpAttributeIdentity, CType(CInt(Columns.ColumnType.Reference) Or Columns.ColumnType.Reference, Columns.ColumnType), AggregationType.CONCATENATE)
                        column.Classifications.Add(semanticClassification)
                        values = New CellValues.ReferenceValueList
                        For Each connectingRow In table2.Rows
                            ' Every row gets a cell, even an empty list when no target is found.
                            ' This keeps row and column shapes consistent.
                            values = GetJumpAttributeValues(model, table2, relatingColumn, connectingRow, relRelatingDictionaryT, relRelatedDictionaryT)
                            connectingRow.Cells.Add(column.Key, values)
                        Next
                    End If

                Next
            Next

        End Sub

        ''' <summary>
        ''' This collects, for one row, the targets reached by following each relationship object
        ''' referenced in relatingColumn.
        ''' </summary>
        Private Shared Function GetJumpAttributeValues(ByVal model As DataModel.Model, ByVal table As DataModel.Table, ByVal relatingColumn As DataModel.ColumnBase, ByVal row As DataModel.Row, ByVal relatingDictionary As Dictionary(Of Identification.TableKey, String), ByVal relatedDictionary As Dictionary(Of Identification.TableKey, String)) As CellValues.ReferenceValueList

            'handle every reference of relating or related
            Dim values As New CellValues.ReferenceValueList
            Dim vs As CellValues.ReferenceValueList = Nothing
            ' A row with no reference list in the relating column yields an empty list, never
            ' Nothing.
            If row.Helper.TryGetReferenceValueList(relatingColumn, vs) Then
                For Each vl As CellValues.ReferenceValue In vs
                    Dim ar As DataModel.Row = model.Helper.GetTableRow(vl)
                    If ar Is Nothing Then
                        Continue For
                    Else
                        If relatingDictionary.ContainsKey(ar.Table.Key) Then
                            Dim arc As String = relatingDictionary.Item(ar.Table.Key)
                            'get the reference to the parent value 

                            Dim va As CellValues.ReferenceValue = Nothing
                            If ar.Helper.TryGetReferenceValue(arc, va) Then

                                ' When the relating end lies in a different table than this row,
                                ' that end is the jump target. When it lies in this same table,
                                ' the row sits on the relating side, so the related end of the
                                ' relationship is taken instead.
                                If va.TableKey <> table.Key Then
                                    values.Add(va)
                                Else
                                    'get the value of the jump column (attribute value)
                                    If relatedDictionary.ContainsKey(ar.Table.Key) Then
                                        Dim ajumpkey As String = relatedDictionary.Item(ar.Table.Key)
                                        Dim jumpCol As DataModel.ColumnBase = ar.Table.Columns.Item(ajumpkey)
                                        'get as list or value depending on the aggregation type of the attribute (value=sum)
                                        If jumpCol.AggregationType = AggregationType.SUM Then
                                            If ar.Helper.TryGetReferenceValue(jumpCol, va) Then
                                                values.Add(va)
                                            End If
                                        Else
                                            Dim avls As CellValues.ReferenceValueList = Nothing
                                            If ar.Helper.TryGetReferenceValueList(jumpCol, avls) Then
                                                values.Merge(avls)
                                            End If
                                        End If
                                    Else
                                        ' Only a warning is raised and the loop goes on, so a
                                        ' missing dictionary entry leaves that reference out of
                                        ' the cell instead of stopping the whole run.
                                        Application.ReportWarning(StringLib.GetString(340742) + ar.Table.Name)
                                    End If
                                End If
                            End If
                        Else
                            Application.ReportWarning(StringLib.GetString(340808) + ar.Table.Name)
                        End If
                    End If
                Next

            End If

            Return values
        End Function

    End Class

    ''' <summary>
    ''' This is an immutable record of one property definition. The column type is kept as a string.
    ''' </summary>
    Public Class PropertyInfo

        Private _parentEntityName As String
        Private _propertySetName As String
        Private _propertyName As String
        Private _typeName As String
        Private _columnType As String

        Public Sub New(ByVal parentEntityName As String, ByVal propertySetName As String, ByVal propertyName As String, ByVal typeName As String, ByVal columnType As String)
            _parentEntityName = parentEntityName
            _propertySetName = propertySetName
            _propertyName = propertyName
            _typeName = typeName
            _columnType = columnType
        End Sub

        Public ReadOnly Property ParentEntityName As String
            Get
                Return _parentEntityName
            End Get
        End Property

        Public ReadOnly Property PropertySetName As String
            Get
                Return _propertySetName
            End Get
        End Property

        Public ReadOnly Property PropertyName As String
            Get
                Return _propertyName
            End Get
        End Property

        Public ReadOnly Property TypeName As String
            Get
                Return _typeName
            End Get
        End Property

        Public ReadOnly Property ColumnType As String
            Get
                Return _columnType
            End Get
        End Property
    End Class

End Namespace
