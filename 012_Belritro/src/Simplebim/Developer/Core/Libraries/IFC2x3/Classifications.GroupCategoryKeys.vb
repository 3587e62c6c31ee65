' Links instance tables of a data model to type-hierarchy classifications that already exist in
' the model's cube, and builds upper-cased lookup keys for group categories.
' AssignTypeHierarchyToInstanceTables looks up each table and each classification key by a
' resource-string index, turns each key through GetTypeHierarchyKey into a key for the cube's
' classification collection, and appends the item it finds to the table's Classifications. The
' GetGroupCategory* functions each fill a resource-held format string with their arguments. The
' three-argument predefined overload takes a type name, and the two-argument one takes a
' ready-made parent key.
Imports Belritro.simplebim.Developer.Core.DataCube


Namespace simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Classifications

    ''' <summary>
    ''' Creates no classifications; it only fetches them from model.Cube.Classifications. Every key
    ''' it builds must therefore already be registered in the cube before this is called. Each table
    ''' name and hierarchy name comes from Resources2.StringLookup by a fixed index, so what is
    ''' linked is set by those resources rather than by the model's contents.
    ''' </summary>
    Public Shared Sub AssignTypeHierarchyToInstanceTables(ByVal model As DataCube.DataModel.Model)
        ' When this resource flag is set, the method returns at once and no table gains any
        ' classification.
        If Resources2.StringLookup.GetFlag(12) Then Exit Sub

        ' Cached so that each lookup below uses the same cube collection instead of reaching
        ' through model.Cube every time.
        Dim cl = model.Cube.Classifications

        ' Each pair follows one pattern: select a table by its resource name, then add the
        ' classification found under GetTypeHierarchyKey of a second resource name. The
        ' classification is resolved at the moment Add runs.
        Dim table As DataCube.DataModel.Table = model.Tables(Resources2.StringLookup.GetString(104870))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(104902))))
        table = model.Tables(Resources2.StringLookup.GetString(104930))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(104962))))
        table = model.Tables(Resources2.StringLookup.GetString(104988))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(105052))))
        table = model.Tables(Resources2.StringLookup.GetString(105110))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(105146))))
        table = model.Tables(Resources2.StringLookup.GetString(105176))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(105216))))
        table = model.Tables(Resources2.StringLookup.GetString(105250))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(105296))))
        table = model.Tables(Resources2.StringLookup.GetString(105336))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(105372))))
        table = model.Tables(Resources2.StringLookup.GetString(105402))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(105436))))
        table = model.Tables(Resources2.StringLookup.GetString(105464))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(105502))))
        table = model.Tables(Resources2.StringLookup.GetString(105534))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(105578))))
        table = model.Tables(Resources2.StringLookup.GetString(105616))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(105648))))
        table = model.Tables(Resources2.StringLookup.GetString(105674))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(105720))))
        table = model.Tables(Resources2.StringLookup.GetString(105760))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(105792))))
        table = model.Tables(Resources2.StringLookup.GetString(105818))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(105888))))
        ' From here some tables receive several classifications. The table variable is reassigned
        ' only when a new table starts, so every Add that follows goes to the most recently
        ' selected table. Inserting or moving a table assignment would move all the Adds below it
        ' to a different table.
        table = model.Tables(Resources2.StringLookup.GetString(105944))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106020))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106054))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106082))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106120))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106166))))
        table = model.Tables(Resources2.StringLookup.GetString(106196))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106258))))
        ' Longest block: every Add from here until the next table assignment lands on this one
        ' table, in the listed order.
        table = model.Tables(Resources2.StringLookup.GetString(106328))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106396))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106454))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106484))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106516))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106542))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106578))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106616))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106658))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106710))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106754))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106806))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106844))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106888))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106926))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(106974))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107014))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107054))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107092))))
        ' The next table is selected, so the Adds that follow stop going to the previous one. If
        ' order matters to a consumer of Table.Classifications, keep the sequence within each
        ' block.
        table = model.Tables(Resources2.StringLookup.GetString(107142))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107194))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107240))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107270))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107326))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107362))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107412))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107460))))
        table = model.Tables(Resources2.StringLookup.GetString(107488))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107534))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107590))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107630))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107670))))
        table = model.Tables(Resources2.StringLookup.GetString(107710))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107766))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107804))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107828))))
        table = model.Tables(Resources2.StringLookup.GetString(107854))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107900))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107956))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(107998))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108038))))
        table = model.Tables(Resources2.StringLookup.GetString(108078))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108136))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108204))))
        ' Another multi-entry block; each key is looked up on its own, so one missing name affects
        ' only its own Add call.
        table = model.Tables(Resources2.StringLookup.GetString(108230))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108278))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108318))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108370))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108416))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108480))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108520))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108546))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108588))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108618))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108668))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108712))))
        table = model.Tables(Resources2.StringLookup.GetString(108756))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108818))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108860))))
        table = model.Tables(Resources2.StringLookup.GetString(108890))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(108948))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(109000))))
        table = model.Tables(Resources2.StringLookup.GetString(109052))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(109092))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(109126))))
        table = model.Tables(Resources2.StringLookup.GetString(109180))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(109238))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(109290))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(109326))))
        table = model.Tables(Resources2.StringLookup.GetString(109388))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(109422))))
        table = model.Tables(Resources2.StringLookup.GetString(109450))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(109506))))
        ' Final pair; after it the method ends without returning anything or checking what it
        ' attached.
        table = model.Tables(Resources2.StringLookup.GetString(109556))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.GetString(109592))))
    End Sub

    ''' <summary>
    ''' Fills a resource format string with the upper-cased instance name, so keys are insensitive
    ''' to the caller's casing. For example, "IfcWall" and "ifcwall" both become "IFCWALL" before
    ''' substitution and so give the same key. ToUpper without arguments follows the current
    ''' culture. A Nothing instanceName raises NullReferenceException at the ToUpper call.
    ''' </summary>
    Public Shared Function GetGroupCategoryInstanceKey(ByVal instanceName As String) As String
        Return String.Format(Resources2.StringLookup.GetString(109624), instanceName.ToUpper)
    End Function

    ''' <summary>
    ''' Same scheme as GetGroupCategoryInstanceKey, but with two placeholders filled in order: the
    ''' upper-cased instance name first, then the upper-cased type name. Swapping the arguments
    ''' yields a different key. Either argument being Nothing fails at its ToUpper call.
    ''' </summary>
    Public Shared Function GetGroupCategoryTypeKey(ByVal instanceName As String, ByVal typeName As String) As String
        Return String.Format(Resources2.StringLookup.GetString(109672), instanceName.ToUpper, typeName.ToUpper)
    End Function

    ''' <summary>
    ''' Builds the most specific key from three upper-cased parts, substituted in order into its own
    ''' resource format. Because every part is upper-cased, "wall", "Wall" and "WALL" give the same
    ''' key at each level.
    ''' </summary>
    Public Shared Function GetGroupCategoryPredefinedKey(ByVal instanceName As String, ByVal typeName As String, ByVal predefinedType As String) As String
        Return String.Format(Resources2.StringLookup.GetString(109728), instanceName.ToUpper, typeName.ToUpper, predefinedType.ToUpper)
    End Function

    ''' <summary>
    ''' Appends a predefined type to a key the caller already holds. Only predefinedType is
    ''' upper-cased; parentKey goes in exactly as given. With parentKey "abc" and predefinedType
    ''' "x", the format receives "abc" and "X". A parentKey that was not built in upper case
    ''' therefore keeps its casing in the result.
    ''' </summary>
    Public Shared Function GetGroupCategoryPredefinedKey(ByVal parentKey As String, ByVal predefinedType As String) As String
        Return String.Format(Resources2.StringLookup.GetString(109792), parentKey, predefinedType.ToUpper)
    End Function

End Class
End Namespace
