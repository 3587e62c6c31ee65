Imports Belritro.simplebim.Developer.Core.DataCube


Namespace simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Classifications

    ''' <summary>
    ''' Attaches classifications from the model's cube to fixed element tables, one or more per
    ''' table. Each Add call goes to whichever table was last assigned to the table variable.
    ''' Nothing here checks for entries already attached, so running this twice on the same model
    ''' calls Add a second time for every pair.
    ''' </summary>
    Public Shared Sub AssignTypeHierarchyToInstanceTables(ByVal model As DataCube.DataModel.Model)
        ' When this flag is set, the method returns before any table is looked up or changed.
        If Resources2.StringLookup.aw(12) Then Exit Sub

        ' All lookups go through this one cube collection, so every classification named below
        ' must already be in it when this runs.
        Dim cl = model.Cube.Classifications

        Dim table As DataCube.DataModel.Table = model.Tables(Resources2.StringLookup.f0iZR39TH(104870))
        ' The name is turned into a key by GetTypeHierarchyKey before lookup, so the cube's
        ' classifications must be keyed the same way.
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(104902))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(104930))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(104962))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(104988))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(105052))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(105110))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(105146))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(105176))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(105216))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(105250))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(105296))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(105336))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(105372))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(105402))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(105436))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(105464))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(105502))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(105534))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(105578))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(105616))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(105648))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(105674))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(105720))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(105760))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(105792))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(105818))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(105888))))
        ' This table gets five classifications. The Add lines after it carry no table lookup of
        ' their own, so a new table assignment placed between them would move the remaining ones
        ' to a different table.
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(105944))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106020))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106054))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106082))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106120))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106166))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(106196))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106258))))
        ' This is the largest group: the eighteen Add lines that follow all attach to this one
        ' table until the next assignment.
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(106328))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106396))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106454))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106484))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106516))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106542))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106578))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106616))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106658))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106710))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106754))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106806))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106844))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106888))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106926))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(106974))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107014))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107054))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107092))))
        ' From here on each assignment starts a new group, and every Add below it attaches to that
        ' table.
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(107142))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107194))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107240))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107270))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107326))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107362))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107412))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107460))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(107488))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107534))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107590))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107630))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107670))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(107710))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107766))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107804))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107828))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(107854))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107900))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107956))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(107998))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108038))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(108078))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108136))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108204))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(108230))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108278))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108318))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108370))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108416))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108480))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108520))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108546))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108588))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108618))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108668))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108712))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(108756))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108818))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108860))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(108890))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(108948))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(109000))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(109052))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(109092))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(109126))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(109180))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(109238))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(109290))))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(109326))))
        ' The last three tables each get a single classification.
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(109388))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(109422))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(109450))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(109506))))
        table = model.Tables(Resources2.StringLookup.f0iZR39TH(109556))
        table.Classifications.Add(cl.Item(GetTypeHierarchyKey(Resources2.StringLookup.f0iZR39TH(109592))))
    End Sub

    ''' <summary>
    ''' Builds the grouping key for an instance name alone. The name is upper-cased first, so names
    ''' differing only in letter case give the same key: "wall" and "Wall" both insert WALL. A null
    ''' name throws NullReferenceException at ToUpper.
    ''' </summary>
    Public Shared Function GetGroupCategoryInstanceKey(ByVal instanceName As String) As String
        Return String.Format(Resources2.StringLookup.f0iZR39TH(109624), instanceName.ToUpper)
    End Function

    ''' <summary>
    ''' Builds a key from both instance and type name, each upper-cased with the current culture's
    ''' rules, so case differences in either part do not produce separate keys. Neither argument may
    ''' be null.
    ''' </summary>
    Public Shared Function GetGroupCategoryTypeKey(ByVal instanceName As String, ByVal typeName As String) As String
        Return String.Format(Resources2.StringLookup.f0iZR39TH(109672), instanceName.ToUpper, typeName.ToUpper)
    End Function

    ''' <summary>
    ''' Builds the full three-part key with every part upper-cased. For "wall", "std", "solid" the
    ''' inserted values are WALL, STD and SOLID. A null in any argument throws before formatting.
    ''' </summary>
    Public Shared Function GetGroupCategoryPredefinedKey(ByVal instanceName As String, ByVal typeName As String, ByVal predefinedType As String) As String
        Return String.Format(Resources2.StringLookup.f0iZR39TH(109728), instanceName.ToUpper, typeName.ToUpper, predefinedType.ToUpper)
    End Function

    ''' <summary>
    ''' Builds a predefined-type key from a key built earlier. Only predefinedType is upper-cased
    ''' here. parentKey is inserted exactly as given, so it stays all upper case only when it comes
    ''' from one of the methods above.
    ''' </summary>
    Public Shared Function GetGroupCategoryPredefinedKey(ByVal parentKey As String, ByVal predefinedType As String) As String
        ' A null parentKey does not throw, because String.Format writes null arguments as empty
        ' text. A null predefinedType throws at ToUpper.
        Return String.Format(Resources2.StringLookup.f0iZR39TH(109792), parentKey, predefinedType.ToUpper)
    End Function

End Class
End Namespace
