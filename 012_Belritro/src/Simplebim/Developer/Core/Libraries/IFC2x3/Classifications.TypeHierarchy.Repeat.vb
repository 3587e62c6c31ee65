' Builds a fixed tree of SemanticClassification entries in a Model, starting from a root returned
' by the DC library's AddTypeHierarchyClassification and placing everything else beneath it. The
' work is one straight-line Sub with no loops, branches or input beyond the model.
' AddIfcClassification calls take two bracketed codes, while AddIfcSubClassification and
' AddIfcLeafClassification calls take one, and every call names its parent by passing a
' SemanticClassification returned by an earlier call. The only state shared between calls is those
' local parent variables, so the whole nesting comes from which variable is passed as the last
' argument. Leaf results are never kept, so no leaf ever becomes a parent.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Classifications

    ''' <summary>
    ''' Gets its result entirely through calls made against the given model and returns nothing.
    ''' Nothing here checks whether model is Nothing or whether the hierarchy is already present, so
    ''' a second call on the same model runs every call below again. What a repeated call does
    ''' depends on the three helper methods. The deepest path built here is root, group1, group2,
    ''' sub13, group5, group6 and then a sub such as sub20 with its leaves, which is seven levels
    ''' below the model.
    ''' </summary>
    Public Shared Sub AddTypeHierarchyClassification(model As Model)
        ' The fully qualified name is required. Inside this class an unqualified
        ' AddTypeHierarchyClassification(model) would bind to this same Sub, which has the same
        ' name and parameter list. That call would either fail to compile, since a Sub yields no
        ' value to assign, or recurse. The returned entry is the single anchor for the tree: only
        ' group1 is attached directly to it.
        Dim rootClassification As SemanticClassification = Belritro.Simplebim.Developer.Core.Libraries.DC.Classifications.AddTypeHierarchyClassification(model)

        Dim group1 As SemanticClassification = AddIfcClassification(model, "[10048]", "[68312]", rootClassification)
        AddIfcSubClassification(model, "[24626]", group1)
        Dim group2 As SemanticClassification = AddIfcClassification(model, "[10080]", "[68386]", group1)
        Dim group3 As SemanticClassification = AddIfcClassification(model, "[10112]", "[68460]", group2)

        ' The pattern repeated from here to the end: capture a sub, then pass it as the parent of
        ' each following leaf call until the next sub. Every sub that receives leaves in this Sub
        ' gets the code "[68562]" exactly once, though its position in the list varies. A new
        ' leaf-bearing sub that follows the same shape would include it too.
        Dim sub1 As SemanticClassification = AddIfcSubClassification(model, "[24654]", group3)
        ' Leaf calls discard their result, so moving a leaf line only changes the order of calls.
        ' The parent argument alone decides where the leaf attaches. Moving a line above the Dim
        ' that declares its parent variable would not compile.
        AddIfcLeafClassification(model, "[68550]", sub1)
        AddIfcLeafClassification(model, "[68562]", sub1)
        AddIfcLeafClassification(model, "[68586]", sub1)
        AddIfcLeafClassification(model, "[68600]", sub1)
        AddIfcLeafClassification(model, "[68616]", sub1)

        Dim sub2 As SemanticClassification = AddIfcSubClassification(model, "[24680]", group3)
        AddIfcLeafClassification(model, "[68562]", sub2)

        ' sub3 has two leaves. "[68632]" occurs nowhere else in this Sub.
        Dim sub3 As SemanticClassification = AddIfcSubClassification(model, "[24738]", group3)
        AddIfcLeafClassification(model, "[68562]", sub3)
        AddIfcLeafClassification(model, "[68632]", sub3)

        ' sub4 receives nine leaves. "[68562]" sits seventh, which shows that list order is not
        ' used to mark the shared code.
        Dim sub4 As SemanticClassification = AddIfcSubClassification(model, "[24768]", group3)
        AddIfcLeafClassification(model, "[68648]", sub4)
        AddIfcLeafClassification(model, "[68668]", sub4)
        AddIfcLeafClassification(model, "[68688]", sub4)
        AddIfcLeafClassification(model, "[68706]", sub4)
        AddIfcLeafClassification(model, "[68726]", sub4)
        AddIfcLeafClassification(model, "[68746]", sub4)
        AddIfcLeafClassification(model, "[68562]", sub4)
        AddIfcLeafClassification(model, "[68766]", sub4)
        AddIfcLeafClassification(model, "[68784]", sub4)

        Dim sub5 As SemanticClassification = AddIfcSubClassification(model, "[24802]", group3)
        AddIfcLeafClassification(model, "[68562]", sub5)

        Dim sub6 As SemanticClassification = AddIfcSubClassification(model, "[24842]", group3)
        AddIfcLeafClassification(model, "[68808]", sub6)
        AddIfcLeafClassification(model, "[68824]", sub6)
        AddIfcLeafClassification(model, "[68838]", sub6)
        AddIfcLeafClassification(model, "[68854]", sub6)
        AddIfcLeafClassification(model, "[68866]", sub6)
        AddIfcLeafClassification(model, "[68882]", sub6)
        AddIfcLeafClassification(model, "[68900]", sub6)
        AddIfcLeafClassification(model, "[68920]", sub6)
        AddIfcLeafClassification(model, "[68562]", sub6)
        AddIfcLeafClassification(model, "[68934]", sub6)
        AddIfcLeafClassification(model, "[68948]", sub6)
        AddIfcLeafClassification(model, "[68964]", sub6)
        AddIfcLeafClassification(model, "[68978]", sub6)

        ' sub7 lists "[68562]" first, followed by two codes unique to this sub.
        Dim sub7 As SemanticClassification = AddIfcSubClassification(model, "[24872]", group3)
        AddIfcLeafClassification(model, "[68562]", sub7)
        AddIfcLeafClassification(model, "[68990]", sub7)
        AddIfcLeafClassification(model, "[69004]", sub7)

        ' sub8 has four leaves. Apart from "[68562]", none of its codes repeats elsewhere.
        Dim sub8 As SemanticClassification = AddIfcSubClassification(model, "[24900]", group3)
        AddIfcLeafClassification(model, "[68562]", sub8)
        AddIfcLeafClassification(model, "[69034]", sub8)
        AddIfcLeafClassification(model, "[69054]", sub8)
        AddIfcLeafClassification(model, "[69078]", sub8)

        Dim sub9 As SemanticClassification = AddIfcSubClassification(model, "[24932]", group3)
        AddIfcLeafClassification(model, "[68562]", sub9)
        AddIfcLeafClassification(model, "[69100]", sub9)
        AddIfcLeafClassification(model, "[69120]", sub9)

        ' sub10 has five leaves, with "[68562]" in second place.
        Dim sub10 As SemanticClassification = AddIfcSubClassification(model, "[24970]", group3)
        AddIfcLeafClassification(model, "[69136]", sub10)
        AddIfcLeafClassification(model, "[68562]", sub10)
        AddIfcLeafClassification(model, "[69150]", sub10)
        AddIfcLeafClassification(model, "[69162]", sub10)
        AddIfcLeafClassification(model, "[69180]", sub10)

        Dim sub11 As SemanticClassification = AddIfcSubClassification(model, "[24996]", group3)
        AddIfcLeafClassification(model, "[69200]", sub11)
        AddIfcLeafClassification(model, "[68562]", sub11)
        AddIfcLeafClassification(model, "[69100]", sub11)
        AddIfcLeafClassification(model, "[69220]", sub11)
        AddIfcLeafClassification(model, "[69120]", sub11)
        AddIfcLeafClassification(model, "[69236]", sub11)

        ' sub12 is the last child of group3. The next call climbs back to group2.
        Dim sub12 As SemanticClassification = AddIfcSubClassification(model, "[25036]", group3)
        AddIfcLeafClassification(model, "[69252]", sub12)
        AddIfcLeafClassification(model, "[68562]", sub12)
        AddIfcLeafClassification(model, "[69266]", sub12)
        AddIfcLeafClassification(model, "[69288]", sub12)
        AddIfcLeafClassification(model, "[69316]", sub12)
        AddIfcLeafClassification(model, "[69346]", sub12)

        Dim sub13 As SemanticClassification = AddIfcSubClassification(model, "[10160]", group2)
        Dim group4 As SemanticClassification = AddIfcClassification(model, "[10216]", "[69366]", sub13)

        ' sub14 has six leaves, with "[68562]" fifth.
        Dim sub14 As SemanticClassification = AddIfcSubClassification(model, "[25062]", group4)
        AddIfcLeafClassification(model, "[69478]", sub14)
        AddIfcLeafClassification(model, "[69522]", sub14)
        AddIfcLeafClassification(model, "[69558]", sub14)
        AddIfcLeafClassification(model, "[69596]", sub14)
        AddIfcLeafClassification(model, "[68562]", sub14)
        AddIfcLeafClassification(model, "[69634]", sub14)

        ' sub15 has seven leaves. Apart from "[68562]", none of its codes repeats elsewhere in
        ' this Sub.
        Dim sub15 As SemanticClassification = AddIfcSubClassification(model, "[25096]", group4)
        AddIfcLeafClassification(model, "[69678]", sub15)
        AddIfcLeafClassification(model, "[69714]", sub15)
        AddIfcLeafClassification(model, "[69728]", sub15)
        AddIfcLeafClassification(model, "[69758]", sub15)
        AddIfcLeafClassification(model, "[69772]", sub15)
        AddIfcLeafClassification(model, "[68562]", sub15)
        AddIfcLeafClassification(model, "[69790]", sub15)

        ' sub16 has seven leaves, with "[68562]" fourth.
        Dim sub16 As SemanticClassification = AddIfcSubClassification(model, "[25124]", group4)
        AddIfcLeafClassification(model, "[69802]", sub16)
        AddIfcLeafClassification(model, "[69830]", sub16)
        AddIfcLeafClassification(model, "[69856]", sub16)
        AddIfcLeafClassification(model, "[68562]", sub16)
        AddIfcLeafClassification(model, "[69892]", sub16)
        AddIfcLeafClassification(model, "[69956]", sub16)
        AddIfcLeafClassification(model, "[70000]", sub16)

        ' sub17 has nine leaves, with "[68562]" seventh.
        Dim sub17 As SemanticClassification = AddIfcSubClassification(model, "[25162]", group4)
        AddIfcLeafClassification(model, "[70020]", sub17)
        AddIfcLeafClassification(model, "[70054]", sub17)
        AddIfcLeafClassification(model, "[70084]", sub17)
        AddIfcLeafClassification(model, "[70116]", sub17)
        AddIfcLeafClassification(model, "[70152]", sub17)
        AddIfcLeafClassification(model, "[70182]", sub17)
        AddIfcLeafClassification(model, "[68562]", sub17)
        AddIfcLeafClassification(model, "[70214]", sub17)
        AddIfcLeafClassification(model, "[70240]", sub17)

        ' sub18 has fourteen leaves, the largest set under group4. The following call leaves
        ' group4 and returns to sub13.
        Dim sub18 As SemanticClassification = AddIfcSubClassification(model, "[25208]", group4)
        AddIfcLeafClassification(model, "[70258]", sub18)
        AddIfcLeafClassification(model, "[70290]", sub18)
        AddIfcLeafClassification(model, "[70328]", sub18)
        AddIfcLeafClassification(model, "[70350]", sub18)
        AddIfcLeafClassification(model, "[70382]", sub18)
        AddIfcLeafClassification(model, "[70414]", sub18)
        AddIfcLeafClassification(model, "[70440]", sub18)
        AddIfcLeafClassification(model, "[70462]", sub18)
        AddIfcLeafClassification(model, "[70488]", sub18)
        AddIfcLeafClassification(model, "[70512]", sub18)
        AddIfcLeafClassification(model, "[70544]", sub18)
        AddIfcLeafClassification(model, "[68562]", sub18)
        AddIfcLeafClassification(model, "[70568]", sub18)
        AddIfcLeafClassification(model, "[70592]", sub18)

        Dim group5 As SemanticClassification = AddIfcClassification(model, "[10286]", "[70618]", sub13)

        ' sub19 is attached directly to group5, next to the eight child groups rather than inside
        ' one of them, and it receives nine leaves.
        Dim sub19 As SemanticClassification = AddIfcSubClassification(model, "[25238]", group5)
        AddIfcLeafClassification(model, "[70724]", sub19)
        AddIfcLeafClassification(model, "[70752]", sub19)
        AddIfcLeafClassification(model, "[70768]", sub19)
        AddIfcLeafClassification(model, "[70786]", sub19)
        AddIfcLeafClassification(model, "[70810]", sub19)
        AddIfcLeafClassification(model, "[70840]", sub19)
        AddIfcLeafClassification(model, "[68562]", sub19)
        AddIfcLeafClassification(model, "[70852]", sub19)
        AddIfcLeafClassification(model, "[70880]", sub19)

        Dim group6 As SemanticClassification = AddIfcClassification(model, "[10350]", "[70918]", group5)

        ' sub20 has ten leaves, with "[68562]" ninth.
        Dim sub20 As SemanticClassification = AddIfcSubClassification(model, "[25308]", group6)
        AddIfcLeafClassification(model, "[71022]", sub20)
        AddIfcLeafClassification(model, "[71042]", sub20)
        AddIfcLeafClassification(model, "[71108]", sub20)
        AddIfcLeafClassification(model, "[71184]", sub20)
        AddIfcLeafClassification(model, "[71210]", sub20)
        AddIfcLeafClassification(model, "[71274]", sub20)
        AddIfcLeafClassification(model, "[71346]", sub20)
        AddIfcLeafClassification(model, "[71410]", sub20)
        AddIfcLeafClassification(model, "[68562]", sub20)
        AddIfcLeafClassification(model, "[71470]", sub20)

        ' sub21 has three leaves, with "[68562]" in the middle.
        Dim sub21 As SemanticClassification = AddIfcSubClassification(model, "[25366]", group6)
        AddIfcLeafClassification(model, "[71508]", sub21)
        AddIfcLeafClassification(model, "[68562]", sub21)
        AddIfcLeafClassification(model, "[71522]", sub21)

        Dim sub22 As SemanticClassification = AddIfcSubClassification(model, "[25396]", group6)
        AddIfcLeafClassification(model, "[71536]", sub22)
        AddIfcLeafClassification(model, "[68562]", sub22)
        AddIfcLeafClassification(model, "[71564]", sub22)
        AddIfcLeafClassification(model, "[71590]", sub22)

        ' sub23 has seven leaves, with "[68562]" fifth.
        Dim sub23 As SemanticClassification = AddIfcSubClassification(model, "[25428]", group6)
        AddIfcLeafClassification(model, "[71612]", sub23)
        AddIfcLeafClassification(model, "[71642]", sub23)
        AddIfcLeafClassification(model, "[71674]", sub23)
        AddIfcLeafClassification(model, "[71710]", sub23)
        AddIfcLeafClassification(model, "[68562]", sub23)
        AddIfcLeafClassification(model, "[71752]", sub23)
        AddIfcLeafClassification(model, "[71788]", sub23)

        ' sub24 repeats "[71590]" from sub22 and adds five codes of its own.
        Dim sub24 As SemanticClassification = AddIfcSubClassification(model, "[25454]", group6)
        AddIfcLeafClassification(model, "[71824]", sub24)
        AddIfcLeafClassification(model, "[71590]", sub24)
        AddIfcLeafClassification(model, "[71872]", sub24)
        AddIfcLeafClassification(model, "[71916]", sub24)
        AddIfcLeafClassification(model, "[71960]", sub24)
        AddIfcLeafClassification(model, "[68562]", sub24)
        AddIfcLeafClassification(model, "[72006]", sub24)

        ' sub25 lists "[68562]" first, followed by two further leaves.
        Dim sub25 As SemanticClassification = AddIfcSubClassification(model, "[25490]", group6)
        AddIfcLeafClassification(model, "[68562]", sub25)
        AddIfcLeafClassification(model, "[72044]", sub25)
        AddIfcLeafClassification(model, "[72060]", sub25)

        ' sub26 has four leaves, with "[68562]" third.
        Dim sub26 As SemanticClassification = AddIfcSubClassification(model, "[25528]", group6)
        AddIfcLeafClassification(model, "[72078]", sub26)
        AddIfcLeafClassification(model, "[72126]", sub26)
        AddIfcLeafClassification(model, "[68562]", sub26)
        AddIfcLeafClassification(model, "[72154]", sub26)

        ' sub27 holds only the shared leaf.
        Dim sub27 As SemanticClassification = AddIfcSubClassification(model, "[25570]", group6)
        AddIfcLeafClassification(model, "[68562]", sub27)

        ' sub28 has six leaves, with "[68562]" second.
        Dim sub28 As SemanticClassification = AddIfcSubClassification(model, "[25622]", group6)
        AddIfcLeafClassification(model, "[72200]", sub28)
        AddIfcLeafClassification(model, "[68562]", sub28)
        AddIfcLeafClassification(model, "[72226]", sub28)
        AddIfcLeafClassification(model, "[72234]", sub28)
        AddIfcLeafClassification(model, "[72280]", sub28)
        AddIfcLeafClassification(model, "[72302]", sub28)

        ' sub29 has ten leaves, with "[68562]" second.
        Dim sub29 As SemanticClassification = AddIfcSubClassification(model, "[25666]", group6)
        AddIfcLeafClassification(model, "[72324]", sub29)
        AddIfcLeafClassification(model, "[68562]", sub29)
        AddIfcLeafClassification(model, "[72414]", sub29)
        AddIfcLeafClassification(model, "[72492]", sub29)
        AddIfcLeafClassification(model, "[72580]", sub29)
        AddIfcLeafClassification(model, "[72664]", sub29)
        AddIfcLeafClassification(model, "[72718]", sub29)
        AddIfcLeafClassification(model, "[72774]", sub29)
        AddIfcLeafClassification(model, "[72850]", sub29)
        AddIfcLeafClassification(model, "[72924]", sub29)

        ' sub30 has six leaves, with "[68562]" fifth.
        Dim sub30 As SemanticClassification = AddIfcSubClassification(model, "[25718]", group6)
        AddIfcLeafClassification(model, "[72980]", sub30)
        AddIfcLeafClassification(model, "[73022]", sub30)
        AddIfcLeafClassification(model, "[73050]", sub30)
        AddIfcLeafClassification(model, "[73108]", sub30)
        AddIfcLeafClassification(model, "[68562]", sub30)
        AddIfcLeafClassification(model, "[73162]", sub30)

        Dim sub31 As SemanticClassification = AddIfcSubClassification(model, "[25756]", group6)
        AddIfcLeafClassification(model, "[68562]", sub31)
        AddIfcLeafClassification(model, "[68920]", sub31)
        AddIfcLeafClassification(model, "[73218]", sub31)

        ' sub32 has fourteen leaves, tied with sub18 for the most outside group7 and group12.
        Dim sub32 As SemanticClassification = AddIfcSubClassification(model, "[25800]", group6)
        AddIfcLeafClassification(model, "[73246]", sub32)
        AddIfcLeafClassification(model, "[73278]", sub32)
        AddIfcLeafClassification(model, "[73310]", sub32)
        AddIfcLeafClassification(model, "[73338]", sub32)
        AddIfcLeafClassification(model, "[73380]", sub32)
        AddIfcLeafClassification(model, "[73420]", sub32)
        AddIfcLeafClassification(model, "[73454]", sub32)
        AddIfcLeafClassification(model, "[73494]", sub32)
        AddIfcLeafClassification(model, "[73524]", sub32)
        AddIfcLeafClassification(model, "[73572]", sub32)
        AddIfcLeafClassification(model, "[73608]", sub32)
        AddIfcLeafClassification(model, "[68562]", sub32)
        AddIfcLeafClassification(model, "[73650]", sub32)
        AddIfcLeafClassification(model, "[73710]", sub32)

        ' sub33 lists "[68562]" first, followed by three more leaves.
        Dim sub33 As SemanticClassification = AddIfcSubClassification(model, "[25838]", group6)
        AddIfcLeafClassification(model, "[68562]", sub33)
        AddIfcLeafClassification(model, "[73750]", sub33)
        AddIfcLeafClassification(model, "[73770]", sub33)
        AddIfcLeafClassification(model, "[73792]", sub33)

        ' sub34 has eight leaves, with "[68562]" sixth.
        Dim sub34 As SemanticClassification = AddIfcSubClassification(model, "[25886]", group6)
        AddIfcLeafClassification(model, "[73818]", sub34)
        AddIfcLeafClassification(model, "[73852]", sub34)
        AddIfcLeafClassification(model, "[73876]", sub34)
        AddIfcLeafClassification(model, "[73914]", sub34)
        AddIfcLeafClassification(model, "[73946]", sub34)
        AddIfcLeafClassification(model, "[68562]", sub34)
        AddIfcLeafClassification(model, "[73980]", sub34)
        AddIfcLeafClassification(model, "[74010]", sub34)

        ' sub35 has four leaves, starting with "[68562]".
        Dim sub35 As SemanticClassification = AddIfcSubClassification(model, "[25926]", group6)
        AddIfcLeafClassification(model, "[68562]", sub35)
        AddIfcLeafClassification(model, "[74032]", sub35)
        AddIfcLeafClassification(model, "[74050]", sub35)
        AddIfcLeafClassification(model, "[74072]", sub35)

        ' sub36 has two leaves: one of its own and "[68562]".
        Dim sub36 As SemanticClassification = AddIfcSubClassification(model, "[25966]", group6)
        AddIfcLeafClassification(model, "[74090]", sub36)
        AddIfcLeafClassification(model, "[68562]", sub36)

        ' sub37 is the last child of group6, and the following line returns to group5.
        Dim sub37 As SemanticClassification = AddIfcSubClassification(model, "[26004]", group6)
        AddIfcLeafClassification(model, "[74106]", sub37)
        AddIfcLeafClassification(model, "[74132]", sub37)
        AddIfcLeafClassification(model, "[74158]", sub37)
        AddIfcLeafClassification(model, "[68562]", sub37)
        AddIfcLeafClassification(model, "[74200]", sub37)

        ' group7 is group5's second child group and the parent of sub38 through sub44.
        Dim group7 As SemanticClassification = AddIfcClassification(model, "[10412]", "[74224]", group5)

        ' sub38 has four leaves, starting with "[68562]".
        Dim sub38 As SemanticClassification = AddIfcSubClassification(model, "[26054]", group7)
        AddIfcLeafClassification(model, "[68562]", sub38)
        AddIfcLeafClassification(model, "[74312]", sub38)
        AddIfcLeafClassification(model, "[74340]", sub38)
        AddIfcLeafClassification(model, "[74402]", sub38)

        ' sub39 has twelve leaves, with "[68562]" eighth.
        Dim sub39 As SemanticClassification = AddIfcSubClassification(model, "[26100]", group7)
        AddIfcLeafClassification(model, "[74468]", sub39)
        AddIfcLeafClassification(model, "[74502]", sub39)
        AddIfcLeafClassification(model, "[74528]", sub39)
        AddIfcLeafClassification(model, "[74556]", sub39)
        AddIfcLeafClassification(model, "[74586]", sub39)
        AddIfcLeafClassification(model, "[74628]", sub39)
        AddIfcLeafClassification(model, "[74662]", sub39)
        AddIfcLeafClassification(model, "[68562]", sub39)
        AddIfcLeafClassification(model, "[74692]", sub39)
        AddIfcLeafClassification(model, "[74716]", sub39)
        AddIfcLeafClassification(model, "[74742]", sub39)
        AddIfcLeafClassification(model, "[74776]", sub39)

        ' sub40 has four leaves, starting with "[68562]".
        Dim sub40 As SemanticClassification = AddIfcSubClassification(model, "[26130]", group7)
        AddIfcLeafClassification(model, "[68562]", sub40)
        AddIfcLeafClassification(model, "[74810]", sub40)
        AddIfcLeafClassification(model, "[74832]", sub40)
        AddIfcLeafClassification(model, "[74846]", sub40)

        ' sub41 has seven leaves, with "[68562]" sixth.
        Dim sub41 As SemanticClassification = AddIfcSubClassification(model, "[26186]", group7)
        AddIfcLeafClassification(model, "[74868]", sub41)
        AddIfcLeafClassification(model, "[74888]", sub41)
        AddIfcLeafClassification(model, "[74914]", sub41)
        AddIfcLeafClassification(model, "[74938]", sub41)
        AddIfcLeafClassification(model, "[74968]", sub41)
        AddIfcLeafClassification(model, "[68562]", sub41)
        AddIfcLeafClassification(model, "[74990]", sub41)

        ' sub42 has seven leaves, with "[68562]" third.
        Dim sub42 As SemanticClassification = AddIfcSubClassification(model, "[26222]", group7)
        AddIfcLeafClassification(model, "[75010]", sub42)
        AddIfcLeafClassification(model, "[75046]", sub42)
        AddIfcLeafClassification(model, "[68562]", sub42)
        AddIfcLeafClassification(model, "[75092]", sub42)
        AddIfcLeafClassification(model, "[75132]", sub42)
        AddIfcLeafClassification(model, "[75152]", sub42)
        AddIfcLeafClassification(model, "[75184]", sub42)

        ' sub43 has six leaves, with "[68562]" third.
        Dim sub43 As SemanticClassification = AddIfcSubClassification(model, "[26272]", group7)
        AddIfcLeafClassification(model, "[75246]", sub43)
        AddIfcLeafClassification(model, "[75268]", sub43)
        AddIfcLeafClassification(model, "[68562]", sub43)
        AddIfcLeafClassification(model, "[75308]", sub43)
        AddIfcLeafClassification(model, "[75336]", sub43)
        AddIfcLeafClassification(model, "[75354]", sub43)

        Dim sub44 As SemanticClassification = AddIfcSubClassification(model, "[26320]", group7)
        AddIfcLeafClassification(model, "[75384]", sub44)
        AddIfcLeafClassification(model, "[75404]", sub44)
        AddIfcLeafClassification(model, "[75418]", sub44)
        AddIfcLeafClassification(model, "[75442]", sub44)
        AddIfcLeafClassification(model, "[75464]", sub44)
        AddIfcLeafClassification(model, "[75482]", sub44)
        AddIfcLeafClassification(model, "[75498]", sub44)
        AddIfcLeafClassification(model, "[75530]", sub44)
        AddIfcLeafClassification(model, "[75556]", sub44)
        AddIfcLeafClassification(model, "[75576]", sub44)
        AddIfcLeafClassification(model, "[68562]", sub44)
        AddIfcLeafClassification(model, "[75592]", sub44)
        AddIfcLeafClassification(model, "[75620]", sub44)
        AddIfcLeafClassification(model, "[75644]", sub44)
        AddIfcLeafClassification(model, "[75680]", sub44)
        AddIfcLeafClassification(model, "[75696]", sub44)
        AddIfcLeafClassification(model, "[75718]", sub44)
        AddIfcLeafClassification(model, "[75754]", sub44)
        AddIfcLeafClassification(model, "[75784]", sub44)
        AddIfcLeafClassification(model, "[75810]", sub44)
        AddIfcLeafClassification(model, "[75834]", sub44)
        AddIfcLeafClassification(model, "[75856]", sub44)

        ' group8 is the parent of sub45 through sub48.
        Dim group8 As SemanticClassification = AddIfcClassification(model, "[10458]", "[75880]", group5)

        Dim sub45 As SemanticClassification = AddIfcSubClassification(model, "[26348]", group8)
        AddIfcLeafClassification(model, "[75962]", sub45)
        AddIfcLeafClassification(model, "[75980]", sub45)
        AddIfcLeafClassification(model, "[75990]", sub45)
        AddIfcLeafClassification(model, "[68562]", sub45)
        AddIfcLeafClassification(model, "[76004]", sub45)

        Dim sub46 As SemanticClassification = AddIfcSubClassification(model, "[26404]", group8)
        AddIfcLeafClassification(model, "[76016]", sub46)
        AddIfcLeafClassification(model, "[76030]", sub46)
        AddIfcLeafClassification(model, "[76052]", sub46)
        AddIfcLeafClassification(model, "[76078]", sub46)
        AddIfcLeafClassification(model, "[76004]", sub46)
        AddIfcLeafClassification(model, "[76098]", sub46)
        AddIfcLeafClassification(model, "[68562]", sub46)
        AddIfcLeafClassification(model, "[76110]", sub46)

        ' sub47 holds only the shared leaf.
        Dim sub47 As SemanticClassification = AddIfcSubClassification(model, "[26444]", group8)
        AddIfcLeafClassification(model, "[68562]", sub47)

        Dim sub48 As SemanticClassification = AddIfcSubClassification(model, "[26484]", group8)
        AddIfcLeafClassification(model, "[76016]", sub48)
        AddIfcLeafClassification(model, "[76030]", sub48)
        AddIfcLeafClassification(model, "[76052]", sub48)
        AddIfcLeafClassification(model, "[76078]", sub48)
        AddIfcLeafClassification(model, "[76004]", sub48)
        AddIfcLeafClassification(model, "[76098]", sub48)
        AddIfcLeafClassification(model, "[68562]", sub48)
        AddIfcLeafClassification(model, "[76110]", sub48)

        ' group9 is the parent of sub49 through sub51.
        Dim group9 As SemanticClassification = AddIfcClassification(model, "[10498]", "[76134]", group5)

        ' sub49 has sixteen leaves, with "[68562]" seventh.
        Dim sub49 As SemanticClassification = AddIfcSubClassification(model, "[26524]", group9)
        AddIfcLeafClassification(model, "[76226]", sub49)
        AddIfcLeafClassification(model, "[76242]", sub49)
        AddIfcLeafClassification(model, "[76266]", sub49)
        AddIfcLeafClassification(model, "[76286]", sub49)
        AddIfcLeafClassification(model, "[76312]", sub49)
        AddIfcLeafClassification(model, "[76338]", sub49)
        AddIfcLeafClassification(model, "[68562]", sub49)
        AddIfcLeafClassification(model, "[76380]", sub49)
        AddIfcLeafClassification(model, "[76398]", sub49)
        AddIfcLeafClassification(model, "[76426]", sub49)
        AddIfcLeafClassification(model, "[76450]", sub49)
        AddIfcLeafClassification(model, "[76480]", sub49)
        AddIfcLeafClassification(model, "[76502]", sub49)
        AddIfcLeafClassification(model, "[76520]", sub49)
        AddIfcLeafClassification(model, "[76540]", sub49)
        AddIfcLeafClassification(model, "[76556]", sub49)

        ' sub50 has eight leaves, with "[68562]" second.
        Dim sub50 As SemanticClassification = AddIfcSubClassification(model, "[26562]", group9)
        AddIfcLeafClassification(model, "[76586]", sub50)
        AddIfcLeafClassification(model, "[68562]", sub50)
        AddIfcLeafClassification(model, "[76608]", sub50)
        AddIfcLeafClassification(model, "[76646]", sub50)
        AddIfcLeafClassification(model, "[76668]", sub50)
        AddIfcLeafClassification(model, "[76720]", sub50)
        AddIfcLeafClassification(model, "[76760]", sub50)
        AddIfcLeafClassification(model, "[76830]", sub50)

        ' sub51 has six leaves, with "[68562]" second.
        Dim sub51 As SemanticClassification = AddIfcSubClassification(model, "[26586]", group9)
        AddIfcLeafClassification(model, "[76862]", sub51)
        AddIfcLeafClassification(model, "[68562]", sub51)
        AddIfcLeafClassification(model, "[76894]", sub51)
        AddIfcLeafClassification(model, "[76928]", sub51)
        AddIfcLeafClassification(model, "[76952]", sub51)
        AddIfcLeafClassification(model, "[76974]", sub51)

        ' group10 is the parent of sub52 through sub55.
        Dim group10 As SemanticClassification = AddIfcClassification(model, "[10548]", "[76998]", group5)

        ' sub52 has five leaves, with "[68562]" second.
        Dim sub52 As SemanticClassification = AddIfcSubClassification(model, "[26612]", group10)
        AddIfcLeafClassification(model, "[77080]", sub52)
        AddIfcLeafClassification(model, "[68562]", sub52)
        AddIfcLeafClassification(model, "[77120]", sub52)
        AddIfcLeafClassification(model, "[77164]", sub52)
        AddIfcLeafClassification(model, "[77200]", sub52)

        ' sub53 has three leaves, with "[68562]" in the middle.
        Dim sub53 As SemanticClassification = AddIfcSubClassification(model, "[26668]", group10)
        AddIfcLeafClassification(model, "[77232]", sub53)
        AddIfcLeafClassification(model, "[68562]", sub53)
        AddIfcLeafClassification(model, "[77260]", sub53)

        Dim sub54 As SemanticClassification = AddIfcSubClassification(model, "[26710]", group10)
        AddIfcLeafClassification(model, "[77296]", sub54)
        AddIfcLeafClassification(model, "[77330]", sub54)
        AddIfcLeafClassification(model, "[68562]", sub54)

        ' sub55 repeats sub54's two codes and adds "[77358]" before them and "[77372]" after
        ' "[68562]".
        Dim sub55 As SemanticClassification = AddIfcSubClassification(model, "[26750]", group10)
        AddIfcLeafClassification(model, "[77358]", sub55)
        AddIfcLeafClassification(model, "[77296]", sub55)
        AddIfcLeafClassification(model, "[77330]", sub55)
        AddIfcLeafClassification(model, "[68562]", sub55)
        AddIfcLeafClassification(model, "[77372]", sub55)

        ' group11 has just two subs, sub56 and sub57.
        Dim group11 As SemanticClassification = AddIfcClassification(model, "[10588]", "[77388]", group5)

        ' sub56 has six leaves, with "[68562]" third.
        Dim sub56 As SemanticClassification = AddIfcSubClassification(model, "[26790]", group11)
        AddIfcLeafClassification(model, "[77482]", sub56)
        AddIfcLeafClassification(model, "[77500]", sub56)
        AddIfcLeafClassification(model, "[68562]", sub56)
        AddIfcLeafClassification(model, "[77528]", sub56)
        AddIfcLeafClassification(model, "[77558]", sub56)
        AddIfcLeafClassification(model, "[77568]", sub56)

        ' sub57 has five leaves, with "[68562]" fourth.
        Dim sub57 As SemanticClassification = AddIfcSubClassification(model, "[26858]", group11)
        AddIfcLeafClassification(model, "[77600]", sub57)
        AddIfcLeafClassification(model, "[77622]", sub57)
        AddIfcLeafClassification(model, "[77644]", sub57)
        AddIfcLeafClassification(model, "[68562]", sub57)
        AddIfcLeafClassification(model, "[77666]", sub57)

        ' group12 is the parent of eleven subs, sub58 through sub68, second only to group6 in
        ' count.
        Dim group12 As SemanticClassification = AddIfcClassification(model, "[10640]", "[77698]", group5)

        ' sub58 has eight leaves, with "[68562]" sixth.
        Dim sub58 As SemanticClassification = AddIfcSubClassification(model, "[26884]", group12)
        AddIfcLeafClassification(model, "[77782]", sub58)
        AddIfcLeafClassification(model, "[77810]", sub58)
        AddIfcLeafClassification(model, "[77828]", sub58)
        AddIfcLeafClassification(model, "[77860]", sub58)
        AddIfcLeafClassification(model, "[77880]", sub58)
        AddIfcLeafClassification(model, "[68562]", sub58)
        AddIfcLeafClassification(model, "[77892]", sub58)
        AddIfcLeafClassification(model, "[77912]", sub58)

        ' sub59 receives twenty-five leaves, the longest list in this Sub. "[68562]" sits seventh.
        Dim sub59 As SemanticClassification = AddIfcSubClassification(model, "[26924]", group12)
        AddIfcLeafClassification(model, "[77928]", sub59)
        AddIfcLeafClassification(model, "[77960]", sub59)
        AddIfcLeafClassification(model, "[77992]", sub59)
        AddIfcLeafClassification(model, "[78026]", sub59)
        AddIfcLeafClassification(model, "[78052]", sub59)
        AddIfcLeafClassification(model, "[78078]", sub59)
        AddIfcLeafClassification(model, "[68562]", sub59)
        AddIfcLeafClassification(model, "[78100]", sub59)
        AddIfcLeafClassification(model, "[78122]", sub59)
        AddIfcLeafClassification(model, "[78150]", sub59)
        AddIfcLeafClassification(model, "[78176]", sub59)
        AddIfcLeafClassification(model, "[78184]", sub59)
        AddIfcLeafClassification(model, "[78226]", sub59)
        AddIfcLeafClassification(model, "[78258]", sub59)
        AddIfcLeafClassification(model, "[78276]", sub59)
        AddIfcLeafClassification(model, "[78298]", sub59)
        AddIfcLeafClassification(model, "[78328]", sub59)
        AddIfcLeafClassification(model, "[78346]", sub59)
        AddIfcLeafClassification(model, "[78378]", sub59)
        AddIfcLeafClassification(model, "[78396]", sub59)
        AddIfcLeafClassification(model, "[78416]", sub59)
        AddIfcLeafClassification(model, "[78448]", sub59)
        AddIfcLeafClassification(model, "[78470]", sub59)
        AddIfcLeafClassification(model, "[78508]", sub59)
        AddIfcLeafClassification(model, "[78532]", sub59)

        ' sub60 has four leaves, with "[68562]" second.
        Dim sub60 As SemanticClassification = AddIfcSubClassification(model, "[26976]", group12)
        AddIfcLeafClassification(model, "[78558]", sub60)
        AddIfcLeafClassification(model, "[68562]", sub60)
        AddIfcLeafClassification(model, "[78600]", sub60)
        AddIfcLeafClassification(model, "[78638]", sub60)

        ' sub61 has six leaves, with "[68562]" second.
        Dim sub61 As SemanticClassification = AddIfcSubClassification(model, "[27022]", group12)
        AddIfcLeafClassification(model, "[78680]", sub61)
        AddIfcLeafClassification(model, "[68562]", sub61)
        AddIfcLeafClassification(model, "[78700]", sub61)
        AddIfcLeafClassification(model, "[78726]", sub61)
        AddIfcLeafClassification(model, "[78766]", sub61)
        AddIfcLeafClassification(model, "[78798]", sub61)

        ' sub62 has four leaves, starting with "[68562]".
        Dim sub62 As SemanticClassification = AddIfcSubClassification(model, "[27086]", group12)
        AddIfcLeafClassification(model, "[68562]", sub62)
        AddIfcLeafClassification(model, "[78820]", sub62)
        AddIfcLeafClassification(model, "[78842]", sub62)
        AddIfcLeafClassification(model, "[78870]", sub62)

        ' sub63 has seven leaves, with "[68562]" sixth.
        Dim sub63 As SemanticClassification = AddIfcSubClassification(model, "[27126]", group12)
        AddIfcLeafClassification(model, "[78894]", sub63)
        AddIfcLeafClassification(model, "[78936]", sub63)
        AddIfcLeafClassification(model, "[78972]", sub63)
        AddIfcLeafClassification(model, "[78998]", sub63)
        AddIfcLeafClassification(model, "[79038]", sub63)
        AddIfcLeafClassification(model, "[68562]", sub63)
        AddIfcLeafClassification(model, "[79064]", sub63)

        ' sub64 has three leaves, starting with "[68562]".
        Dim sub64 As SemanticClassification = AddIfcSubClassification(model, "[27152]", group12)
        AddIfcLeafClassification(model, "[68562]", sub64)
        AddIfcLeafClassification(model, "[79104]", sub64)
        AddIfcLeafClassification(model, "[79130]", sub64)

        ' sub65 has four leaves, starting with "[68562]".
        Dim sub65 As SemanticClassification = AddIfcSubClassification(model, "[27194]", group12)
        AddIfcLeafClassification(model, "[68562]", sub65)
        AddIfcLeafClassification(model, "[79164]", sub65)
        AddIfcLeafClassification(model, "[79208]", sub65)
        AddIfcLeafClassification(model, "[79246]", sub65)

        ' sub66 has eleven leaves, starting with "[68562]".
        Dim sub66 As SemanticClassification = AddIfcSubClassification(model, "[27224]", group12)
        AddIfcLeafClassification(model, "[68562]", sub66)
        AddIfcLeafClassification(model, "[79272]", sub66)
        AddIfcLeafClassification(model, "[79284]", sub66)
        AddIfcLeafClassification(model, "[79300]", sub66)
        AddIfcLeafClassification(model, "[79322]", sub66)
        AddIfcLeafClassification(model, "[79338]", sub66)
        AddIfcLeafClassification(model, "[79350]", sub66)
        AddIfcLeafClassification(model, "[79364]", sub66)
        AddIfcLeafClassification(model, "[79394]", sub66)
        AddIfcLeafClassification(model, "[79430]", sub66)
        AddIfcLeafClassification(model, "[79448]", sub66)

        ' sub67 has four leaves, with "[68562]" third.
        Dim sub67 As SemanticClassification = AddIfcSubClassification(model, "[27274]", group12)
        AddIfcLeafClassification(model, "[79464]", sub67)
        AddIfcLeafClassification(model, "[79498]", sub67)
        AddIfcLeafClassification(model, "[68562]", sub67)
        AddIfcLeafClassification(model, "[79510]", sub67)

        ' sub68 is the last child of group12 and has eleven leaves, with "[68562]" seventh.
        Dim sub68 As SemanticClassification = AddIfcSubClassification(model, "[27318]", group12)
        AddIfcLeafClassification(model, "[79530]", sub68)
        AddIfcLeafClassification(model, "[79568]", sub68)
        AddIfcLeafClassification(model, "[79590]", sub68)
        AddIfcLeafClassification(model, "[79628]", sub68)
        AddIfcLeafClassification(model, "[79650]", sub68)
        AddIfcLeafClassification(model, "[79672]", sub68)
        AddIfcLeafClassification(model, "[68562]", sub68)
        AddIfcLeafClassification(model, "[79694]", sub68)
        AddIfcLeafClassification(model, "[79716]", sub68)
        AddIfcLeafClassification(model, "[79740]", sub68)
        AddIfcLeafClassification(model, "[79778]", sub68)

        ' group13 is group5's last child group, with sub69 and sub70. After it, group5's subtree
        ' is complete.
        Dim group13 As SemanticClassification = AddIfcClassification(model, "[10682]", "[79810]", group5)

        ' sub69 has four leaves, with "[68562]" second.
        Dim sub69 As SemanticClassification = AddIfcSubClassification(model, "[27362]", group13)
        AddIfcLeafClassification(model, "[79908]", sub69)
        AddIfcLeafClassification(model, "[68562]", sub69)
        AddIfcLeafClassification(model, "[79922]", sub69)
        AddIfcLeafClassification(model, "[79948]", sub69)

        ' sub70 has six leaves, with "[68562]" fifth.
        Dim sub70 As SemanticClassification = AddIfcSubClassification(model, "[27404]", group13)
        AddIfcLeafClassification(model, "[79968]", sub70)
        AddIfcLeafClassification(model, "[79992]", sub70)
        AddIfcLeafClassification(model, "[80012]", sub70)
        AddIfcLeafClassification(model, "[80034]", sub70)
        AddIfcLeafClassification(model, "[68562]", sub70)
        AddIfcLeafClassification(model, "[80072]", sub70)

        ' Control climbs back up to group2. group14's children are two subs, not leaves.
        Dim group14 As SemanticClassification = AddIfcClassification(model, "[10738]", "[80098]", group2)
        ' sub71 serves only as the parent of sub72 on the next line. It gets no leaves itself.
        Dim sub71 As SemanticClassification = AddIfcSubClassification(model, "[10788]", group14)
        ' sub72 sits two levels below group14. It has three leaves, starting with "[68562]".
        Dim sub72 As SemanticClassification = AddIfcSubClassification(model, "[27434]", sub71)
        AddIfcLeafClassification(model, "[68562]", sub72)
        AddIfcLeafClassification(model, "[80190]", sub72)
        AddIfcLeafClassification(model, "[80216]", sub72)
        ' sub73 also sits under group14. Its single child on the next line is created with its
        ' return value discarded, so that child stays childless.
        Dim sub73 As SemanticClassification = AddIfcSubClassification(model, "[10840]", group14)
        AddIfcSubClassification(model, "[27486]", sub73)

        ' sub74 is attached directly to group2. Its two children on the following lines are
        ' discarded results, so neither receives leaves.
        Dim sub74 As SemanticClassification = AddIfcSubClassification(model, "[10874]", group2)
        AddIfcSubClassification(model, "[27540]", sub74)
        AddIfcSubClassification(model, "[27576]", sub74)

        ' group15 holds one sub, sub75, which in turn holds only "[68562]".
        Dim group15 As SemanticClassification = AddIfcClassification(model, "[10926]", "[80232]", group2)
        Dim sub75 As SemanticClassification = AddIfcSubClassification(model, "[27638]", group15)
        AddIfcLeafClassification(model, "[68562]", sub75)

        ' sub76 is attached straight to group2 with four leaves, the only leaf-bearing sub at that
        ' level.
        Dim sub76 As SemanticClassification = AddIfcSubClassification(model, "[27666]", group2)
        AddIfcLeafClassification(model, "[80338]", sub76)
        AddIfcLeafClassification(model, "[80368]", sub76)
        AddIfcLeafClassification(model, "[68562]", sub76)
        AddIfcLeafClassification(model, "[80390]", sub76)

        AddIfcSubClassification(model, "[27716]", group1)
    End Sub

End Class
End Namespace
