Imports Belritro.simplebim.Developer.Core.DataCube

Namespace simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Classifications

    ''' <summary>
    ''' Builds the whole type hierarchy in one pass under the base classification from the DC
    ''' library. The only link between nodes is the parent argument, so each call must stay below
    ''' the line that assigns its parent. If a call is moved above that line, its parent variable is
    ''' still Nothing when passed. Every node goes into the model passed in, and this method does no
    ''' check of its own for entries already present in it. All text comes from
    ''' Resources2.StringLookup by integer id, so a label is changed in the resource entry, not
    ''' here. The ids rise in call order from 86728 to 104838, and nothing in this method depends on
    ''' that order.
    ''' </summary>
    Public Shared Sub AddTypeHierarchyClassification(ByVal model As DataModel.Model)

        ' Filled by the DC library's method of the same name before any other node exists, and
        ' used only as the parent of rootItem. That call is written with Global and the full
        ' namespace because an unqualified AddTypeHierarchyClassification inside this class would
        ' bind to this very method, which takes the same DataModel.Model argument, and it would
        ' recurse without end.
        Dim parentClass As Identification.SemanticClassification

        ' rootItem holds the top node of the tree this method builds, and it is filled by the
        ' first helper call after parentClass. Exactly three calls name it as parent: rootClass,
        ' mainItem and classG. Every other node reaches it through mainItem. So rootItem's own
        ' parent argument decides where all 553 nodes made here land: 15 item groups, 81 plain
        ' classifications and 457 derived entries.
        Dim rootItem As Identification.SemanticClassification
        Dim rootClass As Identification.SemanticClassification
        ' mainItem is assigned once and then read by calls far apart. itemA is created right after
        ' it, while classB, itemC, classD, itemE and classF come only after hundreds of other
        ' nodes exist. A local variable keeps its node until the method ends, so a call may name
        ' any earlier node as parent, not only the one created just before it. The same holds for
        ' classB, itemB2 and the other parent variables here.
        Dim mainItem As Identification.SemanticClassification
        ' Groups with ten or more members use two-digit suffixes: classA01 to classA12 below,
        ' classB2a01 to classB2a18 and classB2g01 to classB2g11. Smaller groups use one digit or a
        ' letter. The suffix only sorts the names. A node's place in the tree comes from the last
        ' argument of its own call.
        Dim itemA As Identification.SemanticClassification
        ' Each of classA01 to classA12 is read only by the derived calls that follow its own
        ' creation. None of them is passed as parent to a plain node or an item group, so each
        ' stays one level above its derived leaves and nothing else.
        Dim classA01 As Identification.SemanticClassification
        Dim classA02 As Identification.SemanticClassification
        Dim classA03 As Identification.SemanticClassification
        Dim classA04 As Identification.SemanticClassification
        Dim classA05 As Identification.SemanticClassification
        Dim classA06 As Identification.SemanticClassification
        Dim classA07 As Identification.SemanticClassification
        Dim classA08 As Identification.SemanticClassification
        Dim classA09 As Identification.SemanticClassification
        Dim classA10 As Identification.SemanticClassification
        Dim classA11 As Identification.SemanticClassification
        Dim classA12 As Identification.SemanticClassification
        ' A name prefix is no guide to the parent. classB2 hangs on itemB2, not on classB, and
        ' classB2a01 to classB2a18 hang on itemB2a, not on classB2. Before adding a node next to
        ' one of these, read the last argument of the neighbouring calls rather than the variable
        ' names.
        Dim classB As Identification.SemanticClassification
        ' Of the fifteen item groups, only itemB1 and itemB2 take a plain classification, classB,
        ' as parent. rootItem takes parentClass, and the rest take another item group: mainItem
        ' sits under rootItem, itemA, itemC and itemE under mainItem, and itemB2a to itemB2h under
        ' itemB2.
        Dim itemB1 As Identification.SemanticClassification
        Dim classB1a As Identification.SemanticClassification
        Dim classB1b As Identification.SemanticClassification
        Dim classB1c As Identification.SemanticClassification
        Dim classB1d As Identification.SemanticClassification
        Dim classB1e As Identification.SemanticClassification
        ' itemB2 carries the largest subtree here. Its nine children lead to 9 derived entries
        ' under classB2, plus 101, 62, 22, 30, 16, 11, 87 and 10 under itemB2a to itemB2h. That is
        ' 348 of the 457 derived entries in the method, about three quarters.
        Dim itemB2 As Identification.SemanticClassification
        Dim classB2 As Identification.SemanticClassification
        ' The eighteen variables classB2a01 to classB2a18 are the most plain children for any one
        ' parent in this method; itemA has twelve and itemB2g eleven. Their declaration order
        ' matches the order of creation, so reading down this block gives the order in which the
        ' children appear under itemB2a.
        Dim itemB2a As Identification.SemanticClassification
        Dim classB2a01 As Identification.SemanticClassification
        Dim classB2a02 As Identification.SemanticClassification
        Dim classB2a03 As Identification.SemanticClassification
        Dim classB2a04 As Identification.SemanticClassification
        Dim classB2a05 As Identification.SemanticClassification
        Dim classB2a06 As Identification.SemanticClassification
        Dim classB2a07 As Identification.SemanticClassification
        Dim classB2a08 As Identification.SemanticClassification
        Dim classB2a09 As Identification.SemanticClassification
        Dim classB2a10 As Identification.SemanticClassification
        Dim classB2a11 As Identification.SemanticClassification
        Dim classB2a12 As Identification.SemanticClassification
        Dim classB2a13 As Identification.SemanticClassification
        Dim classB2a14 As Identification.SemanticClassification
        Dim classB2a15 As Identification.SemanticClassification
        Dim classB2a16 As Identification.SemanticClassification
        Dim classB2a17 As Identification.SemanticClassification
        Dim classB2a18 As Identification.SemanticClassification
        ' The groups declared from here to classB2h2 are created under itemB2 in this order:
        ' itemB2b, itemB2c, itemB2d, itemB2e, itemB2f, itemB2g, itemB2h. Each block names its own
        ' group variable in its calls. Swapping two whole blocks therefore changes only their
        ' order among itemB2's children, not which nodes each group holds.
        Dim itemB2b As Identification.SemanticClassification
        Dim classB2b1 As Identification.SemanticClassification
        Dim classB2b2 As Identification.SemanticClassification
        Dim classB2b3 As Identification.SemanticClassification
        Dim classB2b4 As Identification.SemanticClassification
        Dim classB2b5 As Identification.SemanticClassification
        Dim classB2b6 As Identification.SemanticClassification
        Dim classB2b7 As Identification.SemanticClassification
        Dim itemB2c As Identification.SemanticClassification
        Dim classB2c1 As Identification.SemanticClassification
        Dim classB2c2 As Identification.SemanticClassification
        Dim classB2c3 As Identification.SemanticClassification
        Dim classB2c4 As Identification.SemanticClassification
        Dim itemB2d As Identification.SemanticClassification
        Dim classB2d1 As Identification.SemanticClassification
        Dim classB2d2 As Identification.SemanticClassification
        Dim classB2d3 As Identification.SemanticClassification
        Dim itemB2e As Identification.SemanticClassification
        Dim classB2e1 As Identification.SemanticClassification
        Dim classB2e2 As Identification.SemanticClassification
        Dim classB2e3 As Identification.SemanticClassification
        Dim classB2e4 As Identification.SemanticClassification
        Dim itemB2f As Identification.SemanticClassification
        Dim classB2f1 As Identification.SemanticClassification
        Dim classB2f2 As Identification.SemanticClassification
        Dim itemB2g As Identification.SemanticClassification
        Dim classB2g01 As Identification.SemanticClassification
        Dim classB2g02 As Identification.SemanticClassification
        Dim classB2g03 As Identification.SemanticClassification
        Dim classB2g04 As Identification.SemanticClassification
        Dim classB2g05 As Identification.SemanticClassification
        Dim classB2g06 As Identification.SemanticClassification
        Dim classB2g07 As Identification.SemanticClassification
        Dim classB2g08 As Identification.SemanticClassification
        Dim classB2g09 As Identification.SemanticClassification
        Dim classB2g10 As Identification.SemanticClassification
        Dim classB2g11 As Identification.SemanticClassification
        Dim itemB2h As Identification.SemanticClassification
        Dim classB2h1 As Identification.SemanticClassification
        Dim classB2h2 As Identification.SemanticClassification
        ' itemC and itemE are the two item groups under mainItem that are created after classB's
        ' whole subtree. They are small: itemC has two plain children and itemE one, against
        ' twelve under itemA.
        Dim itemC As Identification.SemanticClassification
        Dim classC1 As Identification.SemanticClassification
        ' classC1a and classC2a are declared after classC1 and classC2 and are filled only after
        ' them. Each of their calls needs the parent's node to exist first, and here the parent is
        ' itself a plain classification rather than an item group.
        Dim classC1a As Identification.SemanticClassification
        Dim classC2 As Identification.SemanticClassification
        Dim classC2a As Identification.SemanticClassification
        ' classD, classD1 and classD2 form a plain-only subtree of three nodes, with no item group
        ' and no derived entry inside it.
        Dim classD As Identification.SemanticClassification
        Dim classD1 As Identification.SemanticClassification
        Dim classD2 As Identification.SemanticClassification
        Dim itemE As Identification.SemanticClassification
        Dim classE1 As Identification.SemanticClassification
        ' classF and classG are the last two parent variables declared, and this matches the
        ' creation order. classF's subtree is finished before classG is created, and classG goes
        ' back up to rootItem.
        Dim classF As Identification.SemanticClassification
        Dim classG As Identification.SemanticClassification
        ' derivedClass is the only variable that receives more than one node. All 457 derived
        ' calls assign to it in turn, while each of the other 96 variables declared here is
        ' assigned exactly once. A derived entry that later needs children would need a variable
        ' of its own, because the next derived call replaces whatever derivedClass holds.
        Dim derivedClass As Identification.SemanticClassification


        'Classification - classes
        parentClass = Global.Belritro.simplebim.Developer.Core.Libraries.DC.Classifications.AddTypeHierarchyClassification(model)

        'Classification - types hierarchy
        rootItem = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(86728), Resources2.StringLookup.GetString(86760), parentClass)
        ' Plain classification directly under rootItem that gets no children here. rootItem has
        ' three children, rootClass, mainItem and classG, and classG is created only after
        ' mainItem's whole subtree.
        rootClass = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(86834), rootItem)
        ' mainItem holds six groups in this order: itemA, classB, itemC, classD, itemE and classF.
        ' Item groups and plain classifications are mixed at this level, and all six name mainItem
        ' as parent directly.
        mainItem = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(86862), Resources2.StringLookup.GetString(86894), rootItem)
        ' Item groups take two resource ids, a name followed by a description, while plain and
        ' derived entries take one. itemA holds twelve plain classifications, classA01 to
        ' classA12, each followed by its own derived entries. The counts are 5, 1, 2, 9, 1, 13, 3,
        ' 4, 3, 5, 6 and 6, 58 in all.
        itemA = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(86968), Resources2.StringLookup.GetString(87016), mainItem)
        ' classA01 opens the pattern used through most of the method: item group, then plain
        ' classification, then derived leaves. Here the chain from the top is rootItem, mainItem,
        ' itemA, classA01, so each of its five entries sits five levels below parentClass. That is
        ' one level deeper than classF's entries and two levels above those under itemB2a.
        classA01 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(87106), itemA)
        ' Derived entries are always leaves in this method: each result goes into derivedClass and
        ' is never passed on as a parent. AddDerivedTypeHierarchyClassification is only ever given
        ' a plain classification as parent. A new entry for this group needs classA01 as its last
        ' argument. Which group an entry joins depends on that argument, not on where its line
        ' sits.
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87132), classA01)
        ' The five ids for classA01's entries are 87132, 87144, 87168, 87182 and 87198. They rise
        ' by uneven steps of 12, 24, 14 and 16, so no fixed step gives the id for a new entry
        ' placed between or after them.
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87144), classA01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87168), classA01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87182), classA01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87198), classA01)
        ' classA02 is the first of five plain nodes in this method with exactly one derived entry;
        ' the others are classA05, classB2a08, classB2c3 and classE1. Even with a single leaf, the
        ' node needs its own variable, because the derived call must name it as parent after it
        ' has been created.
        classA02 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(87214), itemA)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87272), classA02)
        classA03 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(87296), itemA)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87326), classA03)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87350), classA03)
        ' classA04's nine entries, ids 87400 to 87560, are the second largest set under itemA
        ' after classA06's thirteen. To move one of them to another group, change its last
        ' argument. Its position in the list then no longer matches its parent, and nothing in
        ' this method checks that.
        classA04 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(87366), itemA)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87400), classA04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87420), classA04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87440), classA04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87458), classA04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87478), classA04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87498), classA04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87518), classA04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87542), classA04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87560), classA04)
        classA05 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(87584), itemA)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87624), classA05)
        ' classA06 has thirteen derived entries, ids 87678 to 87872. That is the largest set under
        ' itemA and 13 of its 58. All thirteen calls pass classA06. A line copied from classA05's
        ' block that still named classA05 would put the new entry under classA05, even though the
        ' line sits among classA06's calls.
        classA06 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(87648), itemA)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87678), classA06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87694), classA06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87708), classA06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87724), classA06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87736), classA06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87752), classA06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87770), classA06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87790), classA06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87804), classA06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87828), classA06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87842), classA06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87858), classA06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87872), classA06)
        ' classA07 starts the second half of itemA's children. classA07 to classA12 hold 27
        ' entries between them, against 31 for classA01 to classA06, so the two halves are close
        ' in size even though classA06 alone has 13.
        classA07 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(87884), itemA)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87912), classA07)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87936), classA07)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(87950), classA07)
        classA08 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(87980), itemA)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88012), classA08)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88036), classA08)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88056), classA08)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88080), classA08)
        ' classA09's own label uses id 88102 and its three entries use 88140 to 88184. Changing
        ' the wording of this group means editing those four resource entries; the calls here stay
        ' as they are.
        classA09 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(88102), itemA)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88140), classA09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88164), classA09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88184), classA09)
        classA10 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(88200), itemA)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88226), classA10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88240), classA10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88264), classA10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88276), classA10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88294), classA10)
        classA11 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(88314), itemA)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88354), classA11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88374), classA11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88398), classA11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88418), classA11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88434), classA11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88450), classA11)
        ' classA12 is the last child of itemA. After its six entries, no call names itemA or any
        ' classA variable again, so itemA's subtree is finished here. It holds 71 nodes: itemA
        ' itself, 12 plain nodes and 58 leaves.
        classA12 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(88466), itemA)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88492), classA12)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88506), classA12)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88530), classA12)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88552), classA12)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88580), classA12)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88610), classA12)
        ' classB is a plain classification, yet it is the parent of the two item groups itemB1 and
        ' itemB2 and has no derived entries of its own. So a plain node may hold item groups, not
        ' only derived entries.
        classB = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(88630), mainItem)
        ' itemB1 holds five plain classifications, classB1a to classB1e. They have 6, 7, 7, 9 and
        ' 14 derived entries, 43 in all.
        itemB1 = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(88686), Resources2.StringLookup.GetString(88756), classB)
        ' classB1a is the first node under itemB1. Its six entries sit six levels below
        ' parentClass, along rootItem, mainItem, classB, itemB1, classB1a. That is one level
        ' deeper than itemA's entries, because classB adds a plain node between mainItem and the
        ' item group.
        classB1a = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(88868), itemB1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88902), classB1a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88946), classB1a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(88982), classB1a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89020), classB1a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89058), classB1a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89082), classB1a)
        ' classB1b is the second of itemB1's five plain children. Its seven entries, ids 89154 to
        ' 89290, sit at the same depth of six as the rest of itemB1's entries.
        classB1b = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(89126), itemB1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89154), classB1b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89190), classB1b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89204), classB1b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89234), classB1b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89248), classB1b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89266), classB1b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89290), classB1b)
        classB1c = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(89302), itemB1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89340), classB1c)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89368), classB1c)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89394), classB1c)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89430), classB1c)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89454), classB1c)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89518), classB1c)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89562), classB1c)
        ' classB1d's nine entries, ids 89628 to 89872, come between classB1c's seven and
        ' classB1e's fourteen. Those three children together hold 30 of itemB1's 43 entries.
        classB1d = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(89582), itemB1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89628), classB1d)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89662), classB1d)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89692), classB1d)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89724), classB1d)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89760), classB1d)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89790), classB1d)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89822), classB1d)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89846), classB1d)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89872), classB1d)
        ' classB1e has fourteen entries, ids 89920 to 90278. That is the most under itemB1 and
        ' just under a third of its 43. After its last entry the next call creates itemB2, also
        ' under classB, so classB's second item group starts straight after itemB1's final leaf.
        classB1e = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(89890), itemB1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89920), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89952), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(89990), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90012), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90044), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90076), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90102), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90124), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90150), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90174), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90206), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90230), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90254), classB1e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90278), classB1e)
        ' itemB2 is the largest group. Its first child is the plain classification classB2, and
        ' after it come eight item groups, itemB2a to itemB2h, all with itemB2 as parent.
        itemB2 = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(90304), Resources2.StringLookup.GetString(90368), classB)
        ' classB2 shares the parent itemB2 with the item groups that follow, so it is their
        ' sibling, not their parent. Its nine derived entries name classB2 explicitly, and the
        ' item groups below name itemB2.
        classB2 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(90474), itemB2)
        ' classB2's entries sit at the same depth as those under itemB1: rootItem, mainItem,
        ' classB, itemB2, classB2, then the entry, six levels. The item groups that follow add one
        ' more level, so the derived entries under itemB2 fall at two different depths.
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90544), classB2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90572), classB2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90588), classB2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90606), classB2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90630), classB2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90660), classB2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90672), classB2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90696), classB2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90724), classB2)
        ' itemB2a holds eighteen plain classifications, classB2a01 to classB2a18. They have 10, 3,
        ' 4, 7, 7, 3, 4, 1, 6, 10, 6, 3, 14, 4, 8, 4, 2 and 5 derived entries, 101 in all.
        itemB2a = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(90762), Resources2.StringLookup.GetString(90824), itemB2)
        ' classB2a01 starts the deepest part of the tree. Its ten entries sit seven levels below
        ' parentClass, along rootItem, mainItem, classB, itemB2, itemB2a, classB2a01. Every
        ' derived entry under itemB2a to itemB2h is at that same depth, 339 entries in all.
        classB2a01 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(90928), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(90986), classB2a01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91006), classB2a01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91072), classB2a01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91148), classB2a01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91174), classB2a01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91238), classB2a01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91310), classB2a01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91374), classB2a01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91434), classB2a01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91458), classB2a01)
        classB2a02 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(91496), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91526), classB2a02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91540), classB2a02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91564), classB2a02)
        classB2a03 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(91578), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91610), classB2a03)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91638), classB2a03)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91662), classB2a03)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91688), classB2a03)
        classB2a04 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(91710), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91736), classB2a04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91766), classB2a04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91798), classB2a04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91834), classB2a04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91876), classB2a04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91900), classB2a04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(91936), classB2a04)
        classB2a05 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(91972), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92008), classB2a05)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92056), classB2a05)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92078), classB2a05)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92122), classB2a05)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92166), classB2a05)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92212), classB2a05)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92236), classB2a05)
        classB2a06 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(92274), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92312), classB2a06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92336), classB2a06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92352), classB2a06)
        classB2a07 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(92370), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92412), classB2a07)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92460), classB2a07)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92488), classB2a07)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92512), classB2a07)
        ' classB2a08 has a single derived entry, id 92610, and it is the only one-entry node under
        ' itemB2a. The next call, classB2a09, names itemB2a as parent again, so the one-entry node
        ' needs no special handling.
        classB2a08 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(92558), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92610), classB2a08)
        classB2a09 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(92634), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92678), classB2a09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92704), classB2a09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92728), classB2a09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92736), classB2a09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92782), classB2a09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92804), classB2a09)
        classB2a10 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(92826), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92878), classB2a10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92968), classB2a10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(92992), classB2a10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93070), classB2a10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93158), classB2a10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93242), classB2a10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93296), classB2a10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93352), classB2a10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93428), classB2a10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93502), classB2a10)
        classB2a11 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(93558), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93596), classB2a11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93638), classB2a11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93666), classB2a11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93724), classB2a11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93778), classB2a11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93802), classB2a11)
        classB2a12 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(93858), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93902), classB2a12)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93926), classB2a12)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(93940), classB2a12)
        ' classB2a13 has fourteen entries, ids 94006 to 94494. That is the largest set under
        ' itemB2a and about one seventh of its 101.
        classB2a13 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(93968), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94006), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94038), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94070), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94098), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94140), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94180), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94214), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94254), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94284), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94332), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94368), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94410), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94434), classB2a13)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94494), classB2a13)
        classB2a14 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(94534), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94582), classB2a14)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94606), classB2a14)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94626), classB2a14)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94648), classB2a14)
        classB2a15 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(94674), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94714), classB2a15)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94748), classB2a15)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94772), classB2a15)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94810), classB2a15)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94842), classB2a15)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94876), classB2a15)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94900), classB2a15)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94930), classB2a15)
        classB2a16 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(94952), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(94992), classB2a16)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95016), classB2a16)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95034), classB2a16)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95056), classB2a16)
        classB2a17 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(95074), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95112), classB2a17)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95128), classB2a17)
        ' classB2a18 is the last child of itemB2a. After its five entries the group holds 120
        ' nodes: itemB2a itself, 18 plain nodes and 101 leaves. That makes it the largest of the
        ' eight groups under itemB2.
        classB2a18 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(95152), itemB2a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95202), classB2a18)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95228), classB2a18)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95254), classB2a18)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95296), classB2a18)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95320), classB2a18)
        ' itemB2b holds seven plain classifications, classB2b1 to classB2b7. They have 4, 12, 4,
        ' 7, 7, 6 and 22 derived entries, 62 in all.
        itemB2b = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(95344), Resources2.StringLookup.GetString(95390), itemB2)
        ' classB2b1 is the first of itemB2b's seven plain children. Its parent argument switches
        ' from itemB2a to itemB2b. A line copied from the block above without that change would
        ' place the new node under itemB2a.
        classB2b1 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(95478), itemB2b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95524), classB2b1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95548), classB2b1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95576), classB2b1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95638), classB2b1)
        classB2b2 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(95704), itemB2b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95734), classB2b2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95768), classB2b2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95794), classB2b2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95822), classB2b2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95852), classB2b2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95894), classB2b2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95928), classB2b2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95958), classB2b2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(95982), classB2b2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96006), classB2b2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96032), classB2b2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96066), classB2b2)
        classB2b3 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(96100), itemB2b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96156), classB2b3)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96180), classB2b3)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96202), classB2b3)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96216), classB2b3)
        classB2b4 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(96238), itemB2b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96274), classB2b4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96294), classB2b4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96320), classB2b4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96344), classB2b4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96374), classB2b4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96396), classB2b4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96420), classB2b4)
        classB2b5 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(96440), itemB2b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96490), classB2b5)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96526), classB2b5)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96572), classB2b5)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96596), classB2b5)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96636), classB2b5)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96656), classB2b5)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96688), classB2b5)
        classB2b6 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(96750), itemB2b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96798), classB2b6)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96820), classB2b6)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96860), classB2b6)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96884), classB2b6)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96912), classB2b6)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96930), classB2b6)
        ' classB2b7 has 22 entries, ids 96988 to 97484, the second largest set in the method after
        ' classB2g02's 25. It also closes itemB2b, which ends with 70 nodes counting itself: 7
        ' plain nodes and 62 leaves.
        classB2b7 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(96960), itemB2b)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(96988), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97008), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97022), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97046), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97068), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97086), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97102), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97134), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97160), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97180), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97196), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97220), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97248), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97272), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97308), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97324), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97346), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97382), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97412), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97438), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97462), classB2b7)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97484), classB2b7)
        ' itemB2c holds four plain classifications, classB2c1 to classB2c4. They have 5, 8, 1 and
        ' 8 derived entries, 22 in all.
        itemB2c = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(97508), Resources2.StringLookup.GetString(97548), itemB2)
        ' itemB2c is the third of the eight groups that name itemB2. Like the others it sits
        ' beside classB2, not under it, so its entries are at depth seven while classB2's are at
        ' depth six.
        classB2c1 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(97630), itemB2c)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97686), classB2c1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97704), classB2c1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97714), classB2c1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97728), classB2c1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97752), classB2c1)
        classB2c2 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(97764), itemB2c)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97804), classB2c2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97818), classB2c2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97840), classB2c2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97866), classB2c2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97886), classB2c2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97898), classB2c2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97910), classB2c2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97934), classB2c2)
        ' With its single entry, classB2c3 is the smallest child of itemB2c. It sits between
        ' classB2c2 and classB2c4, which have eight entries each.
        classB2c3 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(97958), itemB2c)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(97998), classB2c3)
        classB2c4 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(98022), itemB2c)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98062), classB2c4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98076), classB2c4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98098), classB2c4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98124), classB2c4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98144), classB2c4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98156), classB2c4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98168), classB2c4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98192), classB2c4)
        ' itemB2d holds three plain classifications, classB2d1 to classB2d3. They have 16, 8 and 6
        ' derived entries, 30 in all.
        itemB2d = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(98216), Resources2.StringLookup.GetString(98266), itemB2)
        ' classB2d1 has sixteen entries, ids 98396 to 98750. That is more than half of itemB2d's
        ' 30, and the third largest set in the method after 25 under classB2g02 and 22 under
        ' classB2b7.
        classB2d1 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(98358), itemB2d)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98396), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98412), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98436), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98456), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98482), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98508), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98550), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98574), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98592), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98620), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98644), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98674), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98696), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98714), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98734), classB2d1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98750), classB2d1)
        ' classB2d2 holds eight entries, ids 98804 to 99072, and classB2d3 holds six. Together the
        ' two still have fewer than classB2d1's sixteen.
        classB2d2 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(98780), itemB2d)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98804), classB2d2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98826), classB2d2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98850), classB2d2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98888), classB2d2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98910), classB2d2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(98962), classB2d2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99002), classB2d2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99072), classB2d2)
        classB2d3 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(99104), itemB2d)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99130), classB2d3)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99162), classB2d3)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99186), classB2d3)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99220), classB2d3)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99244), classB2d3)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99266), classB2d3)
        ' itemB2e holds four plain classifications, classB2e1 to classB2e4. They have 5, 3, 3 and
        ' 5 derived entries, 16 in all.
        itemB2e = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(99290), Resources2.StringLookup.GetString(99330), itemB2)
        ' itemB2e holds 4 plain children and 16 leaves, 21 nodes counting itself. That works out
        ' to an average of four entries per child, from counts of 5, 3, 3 and 5.
        classB2e1 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(99412), itemB2e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99468), classB2e1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99508), classB2e1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99532), classB2e1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99576), classB2e1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99612), classB2e1)
        classB2e2 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(99644), itemB2e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99686), classB2e2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99714), classB2e2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99738), classB2e2)
        classB2e3 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(99774), itemB2e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99814), classB2e3)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99848), classB2e3)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99876), classB2e3)
        classB2e4 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(99900), itemB2e)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99940), classB2e4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99954), classB2e4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(99988), classB2e4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100016), classB2e4)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100040), classB2e4)
        ' itemB2f holds two plain classifications, classB2f1 and classB2f2. They have 6 and 5
        ' derived entries, 11 in all.
        itemB2f = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(100056), Resources2.StringLookup.GetString(100108), itemB2)
        ' itemB2f and itemB2h are the two smallest groups under itemB2. Each has two plain
        ' children, with 11 and 10 leaves.
        classB2f1 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(100202), itemB2f)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100270), classB2f1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100288), classB2f1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100316), classB2f1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100340), classB2f1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100370), classB2f1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100380), classB2f1)
        classB2f2 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(100412), itemB2f)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100438), classB2f2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100460), classB2f2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100482), classB2f2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100504), classB2f2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100528), classB2f2)
        ' itemB2g holds eleven plain classifications, classB2g01 to classB2g11. They have 8, 25,
        ' 4, 6, 4, 7, 3, 4, 11, 4 and 11 derived entries, 87 in all.
        itemB2g = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(100560), Resources2.StringLookup.GetString(100602), itemB2)
        ' classB2g01 opens itemB2g, the second largest of the eight groups with 99 nodes: itemB2g,
        ' 11 plain nodes and 87 leaves. Only itemB2a's 120 is larger.
        classB2g01 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(100686), itemB2g)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100726), classB2g01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100754), classB2g01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100772), classB2g01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100804), classB2g01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100824), classB2g01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100836), classB2g01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100860), classB2g01)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100880), classB2g01)
        ' classB2g02 has 25 derived entries, ids 100948 to 101576, the most for any one node in
        ' this method. Its ids keep the uneven spacing, with a step of only 8 from 101220 to
        ' 101228. The id range therefore gives no count of the entries; count the calls that name
        ' classB2g02.
        classB2g02 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(100896), itemB2g)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100948), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(100980), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101012), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101046), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101072), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101098), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101120), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101144), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101166), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101194), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101220), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101228), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101270), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101302), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101320), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101342), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101372), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101390), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101422), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101440), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101460), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101492), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101514), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101552), classB2g02)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101576), classB2g02)
        classB2g03 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(101602), itemB2g)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101648), classB2g03)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101690), classB2g03)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101714), classB2g03)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101752), classB2g03)
        classB2g04 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(101794), itemB2g)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101858), classB2g04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101878), classB2g04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101902), classB2g04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101928), classB2g04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(101968), classB2g04)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102000), classB2g04)
        classB2g05 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(102022), itemB2g)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102062), classB2g05)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102086), classB2g05)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102108), classB2g05)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102136), classB2g05)
        classB2g06 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(102160), itemB2g)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102186), classB2g06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102228), classB2g06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102264), classB2g06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102290), classB2g06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102330), classB2g06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102356), classB2g06)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102380), classB2g06)
        classB2g07 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(102420), itemB2g)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102462), classB2g07)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102486), classB2g07)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102512), classB2g07)
        classB2g08 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(102546), itemB2g)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102576), classB2g08)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102600), classB2g08)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102644), classB2g08)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102682), classB2g08)
        classB2g09 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(102708), itemB2g)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102758), classB2g09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102782), classB2g09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102794), classB2g09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102810), classB2g09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102832), classB2g09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102848), classB2g09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102860), classB2g09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102874), classB2g09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102904), classB2g09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102940), classB2g09)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(102958), classB2g09)
        classB2g10 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(102974), itemB2g)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103018), classB2g10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103052), classB2g10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103064), classB2g10)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103088), classB2g10)
        ' classB2g11 is the last child of itemB2g. After its eleven entries, the next call creates
        ' itemB2h under itemB2, not under itemB2g.
        classB2g11 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(103108), itemB2g)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103152), classB2g11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103190), classB2g11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103212), classB2g11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103250), classB2g11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103272), classB2g11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103294), classB2g11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103316), classB2g11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103340), classB2g11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103362), classB2g11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103386), classB2g11)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103424), classB2g11)
        ' itemB2h holds two plain classifications, classB2h1 and classB2h2. They have 4 and 6
        ' derived entries, 10 in all. This is the last group under itemB2, and the next call goes
        ' back up to mainItem.
        itemB2h = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(103456), Resources2.StringLookup.GetString(103512), itemB2)
        ' classB2h1 starts the last group under itemB2. Once classB2h2's entries are done,
        ' itemB2's subtree stands at 409 nodes: itemB2 itself, classB2, the eight item groups,
        ' their 51 plain children and 348 derived entries.
        classB2h1 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(103610), itemB2h)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103652), classB2h1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103666), classB2h1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103690), classB2h1)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103716), classB2h1)
        ' classB2h2 is the last node whose chain runs through classB. With its six entries,
        ' classB's whole subtree reaches 459 nodes: classB itself, itemB1 with its 48 descendants,
        ' and itemB2 with its 408.
        classB2h2 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(103736), itemB2h)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103766), classB2h2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103790), classB2h2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103810), classB2h2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103832), classB2h2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103870), classB2h2)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(103894), classB2h2)
        ' itemC holds two plain classifications, and each nests one more plain classification.
        ' classC1 holds classC1a with three derived entries, and classC2 holds classC2a with none.
        itemC = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(103920), Resources2.StringLookup.GetString(103970), mainItem)
        ' classC1a, created next, names classC1 rather than itemC, so here one plain node parents
        ' another. That happens only under itemC and classD, where classC1, classC2 and classD
        ' take plain children.
        classC1 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(104062), itemC)
        ' classC1a is the plain level between classC1 and its three entries. That puts the entries
        ' six levels below parentClass: rootItem, mainItem, itemC, classC1, classC1a, entry. This
        ' is the same depth as itemB1's entries, but the item group and plain levels come in
        ' another order.
        classC1a = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(104114), classC1)
        ' These entries hang on classC1a, not on classC1. That puts them one level deeper than the
        ' derived entries under itemA, where the plain classification sits straight under the item
        ' group.
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(104166), classC1a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(104190), classC1a)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(104216), classC1a)
        ' classC2 mirrors classC1: it takes itemC as parent and then parents classC2a. For the
        ' tree, only its itemC argument and its place after itemC's creation matter, not that it
        ' follows classC1a's entries.
        classC2 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(104232), itemC)
        ' classC2a gets no children here.
        classC2a = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(104266), classC2)
        ' classD is plain and sits directly under mainItem. Its two plain children, classD1 and
        ' classD2, get no children, so its subtree holds no derived entries.
        classD = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(104320), mainItem)
        ' classD1 and classD2 both name classD, which is created just before them. Together with
        ' rootClass, classC2a and classG, they are the five plain nodes in this method that get no
        ' children at all.
        classD1 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(104372), classD)
        classD2 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(104408), classD)
        ' itemE holds one plain classification, classE1, which has a single derived entry.
        itemE = AddTypeHierarchyItemClassification(model, Resources2.StringLookup.GetString(104470), Resources2.StringLookup.GetString(104534), mainItem)
        ' classE1 is the only child of itemE. itemE is the only item group here with exactly one
        ' child; every other item group has at least two.
        classE1 = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(104640), itemE)
        ' This entry sits five levels below parentClass, along rootItem, mainItem, itemE, classE1,
        ' the same depth as the entries under itemA.
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(104668), classE1)
        ' classF is plain and sits directly under mainItem. Its four derived entries hang on it
        ' with no item group between. They are the shallowest derived entries in this method:
        ' rootItem, mainItem, classF, then the entry.
        classF = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(104692), mainItem)
        ' classF's four entries, ids 104742 to 104818, are the last derived calls in the method.
        ' No derived call comes after them, so the count of 457 is reached here.
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(104742), classF)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(104772), classF)
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(104794), classF)
        ' After this call derivedClass holds the node for id 104818. The only call left creates
        ' classG from rootItem and does not read derivedClass.
        derivedClass = AddDerivedTypeHierarchyClassification(model, Resources2.StringLookup.GetString(104818), classF)
        ' classG is added under rootItem beside rootClass and mainItem, not under mainItem. It is
        ' the last node created and gets no children. Across the whole method there are 457
        ' derived entries.
        classG = AddPlainNamedClassification(model, Resources2.StringLookup.GetString(104838), rootItem)
    End Sub
End Class
End Namespace
