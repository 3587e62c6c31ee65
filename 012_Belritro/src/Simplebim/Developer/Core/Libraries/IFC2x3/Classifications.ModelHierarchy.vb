#Region "Imports"

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Repository

#End Region 'Imports

Namespace simplebim.Developer.Core.Libraries.IFC2x3
    Partial Public Class Classifications

#Region "TypeObject Classification Hierarchy"

        ''' <summary>
        ''' Adds a <see cref="ClassificationBase">classification</see> to an 
        ''' <see cref="Model">Model</see> that applies to all IFC type objects
        ''' </summary>
        ''' <param name="model">Model to which the classifications will be added</param>
        ''' <remarks>The classification is based on the type object classification hierarchy of the Industry
        ''' Foundation Classes (IFC)
        ''' <para>See: http://www.buildingsmart.com/technical/ifc/ifc_releases/ifc-2x3-tc-1</para>
        ''' </remarks>
        Public Shared Sub AddModelHierarchyClassification(ByVal model As Model)

            ' When GetFlag(4) returns False the method returns without touching the model: no root, no
            ' categories and no table links are added. Everything up to End If depends on this one
            ' check, so any new category or link must go inside this If block to sit behind the
            ' same condition.
            If Resources2.StringLookup.GetFlag(4) Then
                ' The root is created before anything else because every top-level category below
                ' takes it as parent, and every numbered category takes one of those. Its key
                ' comes from GetModelHierarchyRootKey and its identification source from
                ' Identities.GetIAIIdenitificationSource for this same model. Nothing here checks
                ' whether that key is already in model.Cube.Classifications, so a second call on
                ' the same model makes a second Add with the same key, and the outcome then rests
                ' on Add. The tree has three levels: this root, four top-level categories (A to D)
                ' and 44 numbered categories under them (26 + 4 + 5 + 9), 49 classifications in
                ' all.
                Dim subClassification As SemanticClassification = model.Cube.Classifications.Add(
                    GetModelHierarchyRootKey(),
                    Resources2.StringLookup.GetString(47830),
                    Resources2.StringLookup.GetString(47872),
                    Identities.GetIAIIdenitificationSource(model),
                    True)

                ' categoryA hangs directly off the root held in subClassification. It is only ever
                ' passed as a parent for A01 to A26 and is never added to a table itself. The same
                ' holds for categoryB, categoryC, categoryD and the root, so only numbered
                ' categories end up on tables.
                Dim categoryA As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(47980), Resources2.StringLookup.GetString(48014), subClassification)
                ' Every numbered A category passes categoryA as parent, so categoryA must be
                ' assigned first. Moving any of these declarations above it would not compile,
                ' because a local cannot be used before it is declared.
                Dim categoryA01 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(48048), Resources2.StringLookup.GetString(48084), categoryA)
                ' categoryA02 is the fourth classification this call creates, after the root,
                ' categoryA and A01. VB evaluates the helper's arguments left to right, so both
                ' lookups on this line finish before the helper is entered. If either lookup or
                ' the helper throws, those three classifications stay in the model, nothing
                ' further is created, and no table has been linked yet, because every link comes
                ' after the last declaration.
                Dim categoryA02 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(48140), Resources2.StringLookup.GetString(48182), categoryA)
                ' On every declaration in this method, the first lookup result fills the helper's
                ' second parameter and the second result fills its third. Swapping the two lookup
                ' calls on a line swaps the two strings the helper receives, and nothing at
                ' compile time or here at run time would catch it.
                Dim categoryA03 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(48244), Resources2.StringLookup.GetString(48290), categoryA)
                ' Each helper result goes into its own local and is not read again until the link
                ' lines below, where it is passed to Classifications.Add. Nothing between the
                ' declaration and those links reassigns it.
                Dim categoryA04 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(48356), Resources2.StringLookup.GetString(48390), categoryA)
                ' The children of categoryA are created in the order these lines appear, because
                ' each helper call runs when its line is reached. Inserting a new A category
                ' between two lines changes that creation order. It still becomes a child of
                ' categoryA only if it passes categoryA as its last argument.
                Dim categoryA05 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(48444), Resources2.StringLookup.GetString(48486), categoryA)
                ' categoryA06 is the eighth classification made in this call. Its table links
                ' start later at the 27th Add on a table, because the 26 links of A01 to A05 come
                ' first.
                Dim categoryA06 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(48548), Resources2.StringLookup.GetString(48608), categoryA)
                ' Every category local is declared inside the If block, so its scope ends at End
                ' If. Code added after End If cannot use these values and would have to obtain the
                ' classifications some other way.
                Dim categoryA07 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(48688), Resources2.StringLookup.GetString(48752), categoryA)
                ' Each helper call passes the same model argument. All 44 numbered categories
                ' therefore belong to the one model whose tables they are later linked to.
                Dim categoryA08 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(48836), Resources2.StringLookup.GetString(48890), categoryA)
                ' categoryA09 is the eleventh classification made in this call: the root,
                ' categoryA, then A01 to A09 in order. A throw on this line leaves ten
                ' classifications in the model and no table links.
                Dim categoryA09 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(48964), Resources2.StringLookup.GetString(49006), categoryA)
                ' No later numbered category reads anything an earlier one produced. Each line
                ' needs only model, its two lookups and categoryA. A line can be dropped without
                ' changing its neighbours, provided its link lines further down go with it, since
                ' they name its local and would no longer compile.
                Dim categoryA10 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(49068), Resources2.StringLookup.GetString(49126), categoryA)
                ' Like GetInheritanceHierarchyClassification in this class, this helper takes the
                ' model first and the parent last. Unlike that method, no String.Format, ToUpper
                ' or ToLower is applied on these lines. Whatever the helper does with its two
                ' strings happens inside it.
                Dim categoryA11 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(49204), Resources2.StringLookup.GetString(49246), categoryA)
                ' categoryA11 is the 13th classification. If this line throws, the root, categoryA
                ' and A01 to A10 stay in the model, and none of them is linked to any table yet.
                Dim categoryA12 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(49308), Resources2.StringLookup.GetString(49348), categoryA)
                ' categoryA13 is the fifteenth classification made. Its links later follow the 129
                ' links of A01 to A12 and fill Adds 130 to 158.
                Dim categoryA13 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(49408), Resources2.StringLookup.GetString(49478), categoryA)
                ' categoryA14 is the 16th classification. A throw here leaves 15 classifications
                ' and no links.
                Dim categoryA14 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(49568), Resources2.StringLookup.GetString(49638), categoryA)
                ' categoryA15 is the 17th classification created in this call.
                Dim categoryA15 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(49728), Resources2.StringLookup.GetString(49802), categoryA)
                ' A16 passes categoryA as parent, as every A child does. Passing subClassification
                ' instead would make it a sibling of categoryA, like categoryB to categoryD,
                ' rather than a child of it.
                Dim categoryA16 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(49896), Resources2.StringLookup.GetString(49970), categoryA)
                ' A17 and A18 are created one after the other here. Their links later form
                ' back-to-back runs as well.
                Dim categoryA17 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(50064), Resources2.StringLookup.GetString(50114), categoryA)
                Dim categoryA18 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(50184), Resources2.StringLookup.GetString(50240), categoryA)
                ' categoryA19 is the 21st classification made. Its links are later Adds 214 to 235
                ' of the 556.
                Dim categoryA19 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(50316), Resources2.StringLookup.GetString(50356), categoryA)
                ' categoryA20 is the 22nd classification created in this call.
                Dim categoryA20 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(50416), Resources2.StringLookup.GetString(50458), categoryA)
                Dim categoryA21 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(50520), Resources2.StringLookup.GetString(50562), categoryA)
                ' Nothing keeps these helper results between calls of this method. A second call
                ' runs every line again and hands the helper the same arguments once more, and
                ' what that yields rests on the helper and on Classifications.Add.
                Dim categoryA22 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(50624), Resources2.StringLookup.GetString(50678), categoryA)
                ' categoryA23 is the 25th classification created in this call.
                Dim categoryA23 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(50752), Resources2.StringLookup.GetString(50806), categoryA)
                Dim categoryA24 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(50880), Resources2.StringLookup.GetString(50926), categoryA)
                ' categoryA25 is the 27th classification. Its link run, Adds 281 to 298, is the
                ' last long run in group A before A26's short one.
                Dim categoryA25 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(50992), Resources2.StringLookup.GetString(51034), categoryA)
                ' A26 closes group A. The next declaration goes back to the root as parent, not to
                ' categoryA.
                Dim categoryA26 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(51096), Resources2.StringLookup.GetString(51136), categoryA)


                ' categoryB is the second child of the root and the parent of B01 to B04. Those
                ' four carry 73 table links between them, 40 of them on B04 alone.
                Dim categoryB As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(51196), Resources2.StringLookup.GetString(51220), subClassification)
                ' categoryB01 is the 30th classification: the root, categoryA, the 26 A children,
                ' categoryB, then this one. Its links start at Add 303, right after group A's.
                Dim categoryB01 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(51244), Resources2.StringLookup.GetString(51266), categoryB)
                ' B02 and B03 relate to B01 and B04 only through their shared parent categoryB. No
                ' line passes one B category into another's call.
                Dim categoryB02 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(51308), Resources2.StringLookup.GetString(51350), categoryB)
                ' categoryB03 is the 32nd classification. A throw here leaves 31 classifications
                ' and no links.
                Dim categoryB03 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(51412), Resources2.StringLookup.GetString(51454), categoryB)
                ' B04 closes group B and is linked to 40 tables, more than any other category in
                ' this method.
                Dim categoryB04 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(51516), Resources2.StringLookup.GetString(51558), categoryB)


                ' categoryC is the third child of the root and the parent of C01 to C05. Together
                ' they carry 76 table links, with C01 on 33 tables and C02 on 20.
                Dim categoryC As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(51620), Resources2.StringLookup.GetString(51668), subClassification)
                ' categoryC01 is the 35th classification. Its links begin at Add 376, after all
                ' 302 A links and 73 B links.
                Dim categoryC01 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(51716), Resources2.StringLookup.GetString(51762), categoryC)
                ' categoryC02 is the 36th classification created in this call.
                Dim categoryC02 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(51828), Resources2.StringLookup.GetString(51888), categoryC)
                ' C03 and C04 are built like every other C child. Later each gets a run of the
                ' same length: Adds 429 to 436 for C03 and 437 to 444 for C04.
                Dim categoryC03 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(51968), Resources2.StringLookup.GetString(52024), categoryC)
                Dim categoryC04 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(52100), Resources2.StringLookup.GetString(52158), categoryC)
                ' C05 closes group C. The next declaration again uses the root as parent.
                Dim categoryC05 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(52236), Resources2.StringLookup.GetString(52282), categoryC)


                ' categoryD is the last child of the root and the parent of D01 to D09. These nine
                ' carry 105 table links, the second-largest group after A with 302.
                Dim categoryD As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(52348), Resources2.StringLookup.GetString(52376), subClassification)
                ' categoryD01 is the 41st classification. A throw here leaves 40 classifications
                ' and no links.
                Dim categoryD01 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(52404), Resources2.StringLookup.GetString(52450), categoryD)
                ' categoryD02 is the 42nd classification created.
                Dim categoryD02 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(52516), Resources2.StringLookup.GetString(52570), categoryD)
                ' categoryD03 is the 43rd classification created.
                Dim categoryD03 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(52644), Resources2.StringLookup.GetString(52698), categoryD)
                ' categoryD04 is the 44th classification created.
                Dim categoryD04 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(52772), Resources2.StringLookup.GetString(52814), categoryD)
                ' categoryD05 is the 45th classification created.
                Dim categoryD05 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(52876), Resources2.StringLookup.GetString(52926), categoryD)
                ' categoryD06 is the 46th classification and is later linked in the longest run of
                ' group D.
                Dim categoryD06 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(52996), Resources2.StringLookup.GetString(53026), categoryD)
                ' categoryD07 is the 47th classification created.
                Dim categoryD07 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(53076), Resources2.StringLookup.GetString(53142), categoryD)
                ' categoryD08 is the 48th classification. Its links later fill Adds 528 to 548,
                ' the second-longest run in group D after D06's.
                Dim categoryD08 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(53228), Resources2.StringLookup.GetString(53286), categoryD)
                ' D09 is the last classification created. Every table link below uses a category
                ' that already exists at this point.
                Dim categoryD09 As SemanticClassification = GetModelHierarchyClassification(model, Resources2.StringLookup.GetString(53364), Resources2.StringLookup.GetString(53422), categoryD)


                '<  ----- manually add classifications for TypeObject classes ------> 
                model.Tables(Resources2.StringLookup.GetString(53500)).Classifications.Add(categoryA01)
                ' This line and the one above link categoryA01 to seven tables. Each model.Tables
                ' lookup is by name, so every name in this block must match a table already in the
                ' model when this runs; this method creates no tables. The same categoryA01 value
                ' is passed for all seven. Across the whole block, 556 Add calls reuse only the 44
                ' numbered categories. This method has no Try block and does nothing to undo the
                ' classifications and links made before a failing lookup or Add.
                model.Tables(Resources2.StringLookup.GetString(53542)).Classifications.Add(categoryA01)
                ' This is Add 3 of 556. All 49 classifications already exist at this point. If
                ' this lookup or Add throws, the two A01 links above stay in the model with the
                ' whole tree, and the other 554 links are never made.
                model.Tables(Resources2.StringLookup.GetString(53590)).Classifications.Add(categoryA01)
                model.Tables(Resources2.StringLookup.GetString(53662)).Classifications.Add(categoryA01)
                ' Whatever Add returns is not used, so no later statement depends on an earlier
                ' link. For a run that completes without a throw, reordering link lines leaves the
                ' same set of Add calls made.
                model.Tables(Resources2.StringLookup.GetString(53698)).Classifications.Add(categoryA01)
                model.Tables(Resources2.StringLookup.GetString(53764)).Classifications.Add(categoryA01)
                ' Add 7, the last A01 link. Nothing in this method removes a classification from a
                ' table. A table named here and also in another category's run is handed both
                ' categories, one Add each.
                model.Tables(Resources2.StringLookup.GetString(53814)).Classifications.Add(categoryA01)

                ' categoryA02 goes on four tables. Links are grouped by category only for reading;
                ' each line does its own lookup and Add.
                model.Tables(Resources2.StringLookup.GetString(53866)).Classifications.Add(categoryA02)
                ' Every link line takes the same three steps: one lookup, a by-name read of
                ' model.Tables, then Add on that table's Classifications. A new link for an
                ' existing category is one more such line, placed anywhere after the category's
                ' declaration and before End If.
                model.Tables(Resources2.StringLookup.GetString(53906)).Classifications.Add(categoryA02)
                model.Tables(Resources2.StringLookup.GetString(53980)).Classifications.Add(categoryA02)
                ' If the Tables indexer returns Nothing for an unknown name instead of throwing,
                ' the .Classifications access on a line like this raises NullReferenceException.
                ' Which of the two happens depends on the indexer.
                model.Tables(Resources2.StringLookup.GetString(54060)).Classifications.Add(categoryA02)

                ' categoryA03 is linked to six tables.
                model.Tables(Resources2.StringLookup.GetString(54124)).Classifications.Add(categoryA03)
                ' Add 13. The object passed here is the one the categoryA03 declaration made. No
                ' link line creates or replaces a category itself.
                model.Tables(Resources2.StringLookup.GetString(54214)).Classifications.Add(categoryA03)
                model.Tables(Resources2.StringLookup.GetString(54310)).Classifications.Add(categoryA03)
                model.Tables(Resources2.StringLookup.GetString(54378)).Classifications.Add(categoryA03)
                ' Nothing checks whether the table already holds categoryA03 before this Add. If a
                ' name came back twice for one category, Add would get the same pair twice and the
                ' outcome would rest on Add.
                model.Tables(Resources2.StringLookup.GetString(54414)).Classifications.Add(categoryA03)
                model.Tables(Resources2.StringLookup.GetString(54456)).Classifications.Add(categoryA03)

                ' categoryA04 is linked to five tables.
                model.Tables(Resources2.StringLookup.GetString(54540)).Classifications.Add(categoryA04)
                ' A04's run covers Adds 18 to 22. The code does not need a category's links to sit
                ' together; an A04 line placed inside another run would make the same link.
                model.Tables(Resources2.StringLookup.GetString(54612)).Classifications.Add(categoryA04)
                model.Tables(Resources2.StringLookup.GetString(54654)).Classifications.Add(categoryA04)
                model.Tables(Resources2.StringLookup.GetString(54718)).Classifications.Add(categoryA04)
                model.Tables(Resources2.StringLookup.GetString(54790)).Classifications.Add(categoryA04)

                ' categoryA05 is linked to four tables.
                model.Tables(Resources2.StringLookup.GetString(54860)).Classifications.Add(categoryA05)
                ' Add 24. Each lookup result is used once and not stored. A name needed on several
                ' lines is therefore looked up again on each of them.
                model.Tables(Resources2.StringLookup.GetString(54908)).Classifications.Add(categoryA05)
                model.Tables(Resources2.StringLookup.GetString(54992)).Classifications.Add(categoryA05)
                ' Add 26 of 556. A throw on this line leaves 25 links made and 531 not made, with
                ' every classification already in place.
                model.Tables(Resources2.StringLookup.GetString(55038)).Classifications.Add(categoryA05)

                ' categoryA06 is linked to twelve tables, the largest group so far in A.
                model.Tables(Resources2.StringLookup.GetString(55080)).Classifications.Add(categoryA06)
                ' A06's run is Adds 27 to 38. Its length matches A10's; those two are the runs of
                ' twelve in group A.
                model.Tables(Resources2.StringLookup.GetString(55132)).Classifications.Add(categoryA06)
                model.Tables(Resources2.StringLookup.GetString(55192)).Classifications.Add(categoryA06)
                model.Tables(Resources2.StringLookup.GetString(55276)).Classifications.Add(categoryA06)
                model.Tables(Resources2.StringLookup.GetString(55344)).Classifications.Add(categoryA06)
                model.Tables(Resources2.StringLookup.GetString(55422)).Classifications.Add(categoryA06)
                ' Add 33. Only the lookup argument differs between lines in a run, and the
                ' category local is the same on each. A line copied from another run that keeps
                ' its old local links the table to the wrong category without any error.
                model.Tables(Resources2.StringLookup.GetString(55492)).Classifications.Add(categoryA06)
                model.Tables(Resources2.StringLookup.GetString(55564)).Classifications.Add(categoryA06)
                model.Tables(Resources2.StringLookup.GetString(55626)).Classifications.Add(categoryA06)
                model.Tables(Resources2.StringLookup.GetString(55712)).Classifications.Add(categoryA06)
                model.Tables(Resources2.StringLookup.GetString(55770)).Classifications.Add(categoryA06)
                ' Add 38 closes A06's run. The method has now made 38 of its 556 links, under 7
                ' percent.
                model.Tables(Resources2.StringLookup.GetString(55830)).Classifications.Add(categoryA06)

                ' categoryA07 is linked to nine tables.
                model.Tables(Resources2.StringLookup.GetString(55886)).Classifications.Add(categoryA07)
                ' A07's run covers Adds 39 to 47. After it, group A has made 47 links.
                model.Tables(Resources2.StringLookup.GetString(55956)).Classifications.Add(categoryA07)
                model.Tables(Resources2.StringLookup.GetString(56034)).Classifications.Add(categoryA07)
                model.Tables(Resources2.StringLookup.GetString(56104)).Classifications.Add(categoryA07)
                model.Tables(Resources2.StringLookup.GetString(56172)).Classifications.Add(categoryA07)
                model.Tables(Resources2.StringLookup.GetString(56246)).Classifications.Add(categoryA07)
                ' Add 45. A table that joins model.Tables only after this method returns gets no
                ' category from this method.
                model.Tables(Resources2.StringLookup.GetString(56286)).Classifications.Add(categoryA07)
                model.Tables(Resources2.StringLookup.GetString(56336)).Classifications.Add(categoryA07)
                model.Tables(Resources2.StringLookup.GetString(56388)).Classifications.Add(categoryA07)

                ' categoryA08 is linked to 23 tables. A missing or misspelt name anywhere in a
                ' long run like this stops the method partway through the run.
                model.Tables(Resources2.StringLookup.GetString(56458)).Classifications.Add(categoryA08)
                ' Add 49, the second A08 link. A08's run spans Adds 48 to 70.
                model.Tables(Resources2.StringLookup.GetString(56492)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(56558)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(56608)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(56654)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(56706)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(56746)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(56804)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(56870)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(56916)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(56980)).Classifications.Add(categoryA08)
                ' Add 59, the twelfth A08 line. A throw here would leave A08 on eleven tables and
                ' never linked to the twelve named from this line on. Every category after A08
                ' would be linked to nothing.
                model.Tables(Resources2.StringLookup.GetString(57038)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(57086)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(57138)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(57212)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(57272)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(57330)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(57388)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(57454)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(57506)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(57574)).Classifications.Add(categoryA08)
                model.Tables(Resources2.StringLookup.GetString(57610)).Classifications.Add(categoryA08)
                ' Add 70 ends A08's run. A01 to A08 have now made 70 links, a little under a
                ' quarter of group A's.
                model.Tables(Resources2.StringLookup.GetString(57686)).Classifications.Add(categoryA08)

                ' categoryA09 is linked to 32 tables, the largest set in group A. Its links make
                ' up a little over a tenth of A's 302.
                model.Tables(Resources2.StringLookup.GetString(57738)).Classifications.Add(categoryA09)
                ' Add 72. A09's run covers Adds 71 to 102. A throw on this line leaves 71 links
                ' made and 485 not made.
                model.Tables(Resources2.StringLookup.GetString(57794)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(57846)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(57902)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(57958)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58004)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58056)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58108)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58198)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58308)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58398)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58508)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58544)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58596)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58662)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58720)).Classifications.Add(categoryA09)
                ' Add 87, partway through A09's run. Each line here passes categoryA09 unchanged,
                ' so A09's coverage is just the set of names its lines look up.
                model.Tables(Resources2.StringLookup.GetString(58762)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58800)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58832)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58876)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58926)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(58976)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(59010)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(59058)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(59110)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(59150)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(59212)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(59286)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(59344)).Classifications.Add(categoryA09)
                ' This line makes Add 100, so 456 links remain after it.
                model.Tables(Resources2.StringLookup.GetString(59416)).Classifications.Add(categoryA09)
                model.Tables(Resources2.StringLookup.GetString(59478)).Classifications.Add(categoryA09)
                ' Add 102 ends A09's run. Group A still has 200 links to make at this point.
                model.Tables(Resources2.StringLookup.GetString(59526)).Classifications.Add(categoryA09)

                ' categoryA10 is linked to twelve tables.
                model.Tables(Resources2.StringLookup.GetString(59562)).Classifications.Add(categoryA10)
                ' A10's run is Adds 103 to 114. A throw on this line would leave 103 links made
                ' and 453 not made.
                model.Tables(Resources2.StringLookup.GetString(59638)).Classifications.Add(categoryA10)
                model.Tables(Resources2.StringLookup.GetString(59690)).Classifications.Add(categoryA10)
                model.Tables(Resources2.StringLookup.GetString(59764)).Classifications.Add(categoryA10)
                model.Tables(Resources2.StringLookup.GetString(59846)).Classifications.Add(categoryA10)
                model.Tables(Resources2.StringLookup.GetString(59942)).Classifications.Add(categoryA10)
                model.Tables(Resources2.StringLookup.GetString(60022)).Classifications.Add(categoryA10)
                model.Tables(Resources2.StringLookup.GetString(60112)).Classifications.Add(categoryA10)
                model.Tables(Resources2.StringLookup.GetString(60186)).Classifications.Add(categoryA10)
                model.Tables(Resources2.StringLookup.GetString(60270)).Classifications.Add(categoryA10)
                model.Tables(Resources2.StringLookup.GetString(60314)).Classifications.Add(categoryA10)
                model.Tables(Resources2.StringLookup.GetString(60388)).Classifications.Add(categoryA10)

                ' categoryA11 is linked to six tables.
                model.Tables(Resources2.StringLookup.GetString(60442)).Classifications.Add(categoryA11)
                ' A11's run is Adds 115 to 120, a short run between A10's and A12's.
                model.Tables(Resources2.StringLookup.GetString(60482)).Classifications.Add(categoryA11)
                model.Tables(Resources2.StringLookup.GetString(60574)).Classifications.Add(categoryA11)
                model.Tables(Resources2.StringLookup.GetString(60624)).Classifications.Add(categoryA11)
                model.Tables(Resources2.StringLookup.GetString(60680)).Classifications.Add(categoryA11)
                model.Tables(Resources2.StringLookup.GetString(60746)).Classifications.Add(categoryA11)

                ' categoryA12 is linked to nine tables.
                model.Tables(Resources2.StringLookup.GetString(60794)).Classifications.Add(categoryA12)
                ' A12's run is Adds 121 to 129.
                model.Tables(Resources2.StringLookup.GetString(60858)).Classifications.Add(categoryA12)
                model.Tables(Resources2.StringLookup.GetString(60920)).Classifications.Add(categoryA12)
                model.Tables(Resources2.StringLookup.GetString(60966)).Classifications.Add(categoryA12)
                model.Tables(Resources2.StringLookup.GetString(61026)).Classifications.Add(categoryA12)
                model.Tables(Resources2.StringLookup.GetString(61090)).Classifications.Add(categoryA12)
                model.Tables(Resources2.StringLookup.GetString(61144)).Classifications.Add(categoryA12)
                model.Tables(Resources2.StringLookup.GetString(61192)).Classifications.Add(categoryA12)
                model.Tables(Resources2.StringLookup.GetString(61228)).Classifications.Add(categoryA12)

                ' categoryA13 is linked to 29 tables, second only to A09 within group A.
                model.Tables(Resources2.StringLookup.GetString(61280)).Classifications.Add(categoryA13)
                ' A13's run is Adds 130 to 158. A throw on this line, Add 131, would leave A13 on
                ' one table only.
                model.Tables(Resources2.StringLookup.GetString(61326)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(61370)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(61422)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(61494)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(61560)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(61642)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(61720)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(61802)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(61852)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(61918)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62006)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62066)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62114)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62186)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62234)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62312)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62356)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62404)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62468)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62536)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62602)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62664)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62736)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62782)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62824)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62894)).Classifications.Add(categoryA13)
                model.Tables(Resources2.StringLookup.GetString(62954)).Classifications.Add(categoryA13)
                ' Add 158 ends A13's run. Together with A09's run, these make 61 links, about a
                ' fifth of group A's 302.
                model.Tables(Resources2.StringLookup.GetString(63040)).Classifications.Add(categoryA13)

                ' categoryA14 is linked to fifteen tables.
                model.Tables(Resources2.StringLookup.GetString(63112)).Classifications.Add(categoryA14)
                ' A14's run is Adds 159 to 173.
                model.Tables(Resources2.StringLookup.GetString(63186)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(63246)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(63326)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(63384)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(63462)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(63538)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(63610)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(63660)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(63730)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(63776)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(63842)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(63918)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(63962)).Classifications.Add(categoryA14)
                model.Tables(Resources2.StringLookup.GetString(64012)).Classifications.Add(categoryA14)

                ' categoryA15 is linked to seventeen tables.
                model.Tables(Resources2.StringLookup.GetString(64078)).Classifications.Add(categoryA15)
                ' A15's run is Adds 174 to 190.
                model.Tables(Resources2.StringLookup.GetString(64134)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(64192)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(64272)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(64324)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(64406)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(64478)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(64528)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(64586)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(64668)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(64722)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(64796)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(64874)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(64950)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(65004)).Classifications.Add(categoryA15)
                model.Tables(Resources2.StringLookup.GetString(65058)).Classifications.Add(categoryA15)
                ' Add 190 ends A15's run. Just over three fifths of group A's links are now made.
                model.Tables(Resources2.StringLookup.GetString(65134)).Classifications.Add(categoryA15)

                ' categoryA16 is linked to nine tables.
                model.Tables(Resources2.StringLookup.GetString(65190)).Classifications.Add(categoryA16)
                ' A16's run is Adds 191 to 199.
                model.Tables(Resources2.StringLookup.GetString(65256)).Classifications.Add(categoryA16)
                model.Tables(Resources2.StringLookup.GetString(65332)).Classifications.Add(categoryA16)
                model.Tables(Resources2.StringLookup.GetString(65392)).Classifications.Add(categoryA16)
                model.Tables(Resources2.StringLookup.GetString(65460)).Classifications.Add(categoryA16)
                model.Tables(Resources2.StringLookup.GetString(65528)).Classifications.Add(categoryA16)
                model.Tables(Resources2.StringLookup.GetString(65594)).Classifications.Add(categoryA16)
                model.Tables(Resources2.StringLookup.GetString(65648)).Classifications.Add(categoryA16)
                model.Tables(Resources2.StringLookup.GetString(65726)).Classifications.Add(categoryA16)

                ' categoryA17 is linked to seven tables.
                model.Tables(Resources2.StringLookup.GetString(65802)).Classifications.Add(categoryA17)
                ' A17's run is Adds 200 to 206. A18's run follows directly, Adds 207 to 213.
                model.Tables(Resources2.StringLookup.GetString(65844)).Classifications.Add(categoryA17)
                model.Tables(Resources2.StringLookup.GetString(65920)).Classifications.Add(categoryA17)
                model.Tables(Resources2.StringLookup.GetString(66000)).Classifications.Add(categoryA17)
                model.Tables(Resources2.StringLookup.GetString(66074)).Classifications.Add(categoryA17)
                model.Tables(Resources2.StringLookup.GetString(66116)).Classifications.Add(categoryA17)
                model.Tables(Resources2.StringLookup.GetString(66164)).Classifications.Add(categoryA17)

                ' categoryA18 is linked to seven tables.
                model.Tables(Resources2.StringLookup.GetString(66224)).Classifications.Add(categoryA18)
                ' Add 208. The lookup result goes straight into the Tables indexer without any
                ' check, so whatever GetString returns, Nothing included, reaches that indexer as
                ' it is.
                model.Tables(Resources2.StringLookup.GetString(66296)).Classifications.Add(categoryA18)
                model.Tables(Resources2.StringLookup.GetString(66372)).Classifications.Add(categoryA18)
                model.Tables(Resources2.StringLookup.GetString(66446)).Classifications.Add(categoryA18)
                model.Tables(Resources2.StringLookup.GetString(66504)).Classifications.Add(categoryA18)
                model.Tables(Resources2.StringLookup.GetString(66588)).Classifications.Add(categoryA18)
                model.Tables(Resources2.StringLookup.GetString(66666)).Classifications.Add(categoryA18)

                ' categoryA19 is linked to 22 tables.
                model.Tables(Resources2.StringLookup.GetString(66754)).Classifications.Add(categoryA19)
                ' A19's run is Adds 214 to 235. A throw on this line would leave 214 links made
                ' and 342 not made.
                model.Tables(Resources2.StringLookup.GetString(66828)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(66898)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(66978)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67054)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67110)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67174)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67242)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67298)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67360)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67434)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67508)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67566)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67624)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67680)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67736)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67810)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67872)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(67948)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(68004)).Classifications.Add(categoryA19)
                model.Tables(Resources2.StringLookup.GetString(68066)).Classifications.Add(categoryA19)
                ' Add 235 ends A19's run. 67 A links remain, all for A20 to A26.
                model.Tables(Resources2.StringLookup.GetString(68122)).Classifications.Add(categoryA19)

                ' categoryA20 is linked to nine tables.
                model.Tables(Resources2.StringLookup.GetString(68178)).Classifications.Add(categoryA20)
                ' A20's run is Adds 236 to 244.
                model.Tables(Resources2.StringLookup.GetString(68232)).Classifications.Add(categoryA20)
                model.Tables(Resources2.StringLookup.GetString(68296)).Classifications.Add(categoryA20)
                model.Tables(Resources2.StringLookup.GetString(68380)).Classifications.Add(categoryA20)
                model.Tables(Resources2.StringLookup.GetString(68450)).Classifications.Add(categoryA20)
                model.Tables(Resources2.StringLookup.GetString(68512)).Classifications.Add(categoryA20)
                model.Tables(Resources2.StringLookup.GetString(68570)).Classifications.Add(categoryA20)
                model.Tables(Resources2.StringLookup.GetString(68638)).Classifications.Add(categoryA20)
                model.Tables(Resources2.StringLookup.GetString(68700)).Classifications.Add(categoryA20)

                ' categoryA21 is linked to seven tables.
                model.Tables(Resources2.StringLookup.GetString(68760)).Classifications.Add(categoryA21)
                ' A21's run is Adds 245 to 251.
                model.Tables(Resources2.StringLookup.GetString(68830)).Classifications.Add(categoryA21)
                model.Tables(Resources2.StringLookup.GetString(68878)).Classifications.Add(categoryA21)
                model.Tables(Resources2.StringLookup.GetString(68928)).Classifications.Add(categoryA21)
                model.Tables(Resources2.StringLookup.GetString(68980)).Classifications.Add(categoryA21)
                model.Tables(Resources2.StringLookup.GetString(69028)).Classifications.Add(categoryA21)
                model.Tables(Resources2.StringLookup.GetString(69080)).Classifications.Add(categoryA21)

                ' categoryA22 is linked to eleven tables.
                model.Tables(Resources2.StringLookup.GetString(69132)).Classifications.Add(categoryA22)
                ' A22's run is Adds 252 to 262.
                model.Tables(Resources2.StringLookup.GetString(69216)).Classifications.Add(categoryA22)
                model.Tables(Resources2.StringLookup.GetString(69306)).Classifications.Add(categoryA22)
                model.Tables(Resources2.StringLookup.GetString(69394)).Classifications.Add(categoryA22)
                model.Tables(Resources2.StringLookup.GetString(69462)).Classifications.Add(categoryA22)
                model.Tables(Resources2.StringLookup.GetString(69528)).Classifications.Add(categoryA22)
                model.Tables(Resources2.StringLookup.GetString(69580)).Classifications.Add(categoryA22)
                model.Tables(Resources2.StringLookup.GetString(69646)).Classifications.Add(categoryA22)
                model.Tables(Resources2.StringLookup.GetString(69692)).Classifications.Add(categoryA22)
                model.Tables(Resources2.StringLookup.GetString(69754)).Classifications.Add(categoryA22)
                model.Tables(Resources2.StringLookup.GetString(69818)).Classifications.Add(categoryA22)

                ' categoryA23 is linked to thirteen tables.
                model.Tables(Resources2.StringLookup.GetString(69886)).Classifications.Add(categoryA23)
                ' A23's run is Adds 263 to 275.
                model.Tables(Resources2.StringLookup.GetString(69952)).Classifications.Add(categoryA23)
                model.Tables(Resources2.StringLookup.GetString(70018)).Classifications.Add(categoryA23)
                model.Tables(Resources2.StringLookup.GetString(70084)).Classifications.Add(categoryA23)
                model.Tables(Resources2.StringLookup.GetString(70164)).Classifications.Add(categoryA23)
                model.Tables(Resources2.StringLookup.GetString(70240)).Classifications.Add(categoryA23)
                model.Tables(Resources2.StringLookup.GetString(70318)).Classifications.Add(categoryA23)
                model.Tables(Resources2.StringLookup.GetString(70392)).Classifications.Add(categoryA23)
                model.Tables(Resources2.StringLookup.GetString(70466)).Classifications.Add(categoryA23)
                model.Tables(Resources2.StringLookup.GetString(70554)).Classifications.Add(categoryA23)
                model.Tables(Resources2.StringLookup.GetString(70662)).Classifications.Add(categoryA23)
                model.Tables(Resources2.StringLookup.GetString(70736)).Classifications.Add(categoryA23)
                ' Add 275 ends A23's run. A23 to A26 carry the last 40 of group A's links.
                model.Tables(Resources2.StringLookup.GetString(70824)).Classifications.Add(categoryA23)

                ' categoryA24 is linked to five tables.
                model.Tables(Resources2.StringLookup.GetString(70898)).Classifications.Add(categoryA24)
                ' A24's run is Adds 276 to 280.
                model.Tables(Resources2.StringLookup.GetString(70960)).Classifications.Add(categoryA24)
                model.Tables(Resources2.StringLookup.GetString(71032)).Classifications.Add(categoryA24)
                model.Tables(Resources2.StringLookup.GetString(71090)).Classifications.Add(categoryA24)
                model.Tables(Resources2.StringLookup.GetString(71176)).Classifications.Add(categoryA24)

                ' categoryA25 is linked to eighteen tables.
                model.Tables(Resources2.StringLookup.GetString(71230)).Classifications.Add(categoryA25)
                ' A25's run is Adds 281 to 298. A throw here would leave 281 links made and 275
                ' not made.
                model.Tables(Resources2.StringLookup.GetString(71276)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71332)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71364)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71406)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71446)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71478)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71520)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71572)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71618)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71650)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71692)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71740)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71772)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71812)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71850)).Classifications.Add(categoryA25)
                model.Tables(Resources2.StringLookup.GetString(71886)).Classifications.Add(categoryA25)
                ' Add 298 ends A25's run, leaving only A26's links in group A.
                model.Tables(Resources2.StringLookup.GetString(71930)).Classifications.Add(categoryA25)

                ' categoryA26 is linked to four tables. This block ends group A's links: 302 in
                ' total over its 26 categories.
                model.Tables(Resources2.StringLookup.GetString(71976)).Classifications.Add(categoryA26)
                ' Add 300. A26's run is Adds 299 to 302.
                model.Tables(Resources2.StringLookup.GetString(72022)).Classifications.Add(categoryA26)
                model.Tables(Resources2.StringLookup.GetString(72070)).Classifications.Add(categoryA26)
                ' Add 302 is the last A link. A throw on B01's first line, next, would leave group
                ' A complete and groups B to D without any of their 254 links.
                model.Tables(Resources2.StringLookup.GetString(72104)).Classifications.Add(categoryA26)

                ' Group B's links start here. categoryB01 is linked to 23 tables.
                model.Tables(Resources2.StringLookup.GetString(72144)).Classifications.Add(categoryB01)
                ' Add 304. B01's run is Adds 303 to 325. Each line passes categoryB01, never
                ' categoryB itself, as is true of every group parent in this method.
                model.Tables(Resources2.StringLookup.GetString(72178)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72212)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72250)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72296)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72330)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72380)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72438)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72500)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72558)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72620)).Classifications.Add(categoryB01)
                ' Add 313. categoryB01 is held in one local and passed on each of these lines
                ' without being looked up again. The object linked is always the one the B01
                ' helper call returned.
                model.Tables(Resources2.StringLookup.GetString(72682)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72746)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72796)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72874)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(72940)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(73004)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(73072)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(73128)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(73168)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(73236)).Classifications.Add(categoryB01)
                model.Tables(Resources2.StringLookup.GetString(73282)).Classifications.Add(categoryB01)
                ' Add 325 ends B01's run.
                model.Tables(Resources2.StringLookup.GetString(73326)).Classifications.Add(categoryB01)

                ' categoryB02 is linked to four tables.
                model.Tables(Resources2.StringLookup.GetString(73372)).Classifications.Add(categoryB02)
                ' B02's run is Adds 326 to 329.
                model.Tables(Resources2.StringLookup.GetString(73432)).Classifications.Add(categoryB02)
                model.Tables(Resources2.StringLookup.GetString(73498)).Classifications.Add(categoryB02)
                model.Tables(Resources2.StringLookup.GetString(73568)).Classifications.Add(categoryB02)

                ' categoryB03 is linked to six tables.
                model.Tables(Resources2.StringLookup.GetString(73628)).Classifications.Add(categoryB03)
                ' B03's run is Adds 330 to 335.
                model.Tables(Resources2.StringLookup.GetString(73670)).Classifications.Add(categoryB03)
                model.Tables(Resources2.StringLookup.GetString(73724)).Classifications.Add(categoryB03)
                model.Tables(Resources2.StringLookup.GetString(73786)).Classifications.Add(categoryB03)
                model.Tables(Resources2.StringLookup.GetString(73818)).Classifications.Add(categoryB03)
                model.Tables(Resources2.StringLookup.GetString(73858)).Classifications.Add(categoryB03)

                ' categoryB04 is linked to 40 tables, the longest run in this method. With B01's
                ' 23, B02's 4 and B03's 6, that gives group B 73 links.
                model.Tables(Resources2.StringLookup.GetString(73906)).Classifications.Add(categoryB04)
                ' Add 337. B04's run is Adds 336 to 375, so a throw partway leaves B04 only on the
                ' tables named before the failing line. For example, a throw on this line leaves
                ' it on one table.
                model.Tables(Resources2.StringLookup.GetString(73950)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(73990)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74054)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74126)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74178)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74218)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74266)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74328)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74398)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74456)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74510)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74564)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74620)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74678)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74744)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74776)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74828)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(74886)).Classifications.Add(categoryB04)
                ' Add 355, the 20th B04 line. A throw here would leave B04 on 19 tables, with
                ' groups C and D missing all 181 of their links.
                model.Tables(Resources2.StringLookup.GetString(74952)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75014)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75086)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75142)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75230)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75314)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75380)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75434)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75488)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75548)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75634)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75698)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75754)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75808)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75840)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75874)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75916)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(75952)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(76008)).Classifications.Add(categoryB04)
                model.Tables(Resources2.StringLookup.GetString(76072)).Classifications.Add(categoryB04)
                ' Add 375 ends group B. 375 of the 556 links, about two thirds, are now made.
                model.Tables(Resources2.StringLookup.GetString(76124)).Classifications.Add(categoryB04)

                ' Group C's links start here. categoryC01 is linked to 33 tables, the most of any
                ' category outside B04.
                model.Tables(Resources2.StringLookup.GetString(76156)).Classifications.Add(categoryC01)
                ' Add 377. C01's run is Adds 376 to 408.
                model.Tables(Resources2.StringLookup.GetString(76188)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76228)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76264)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76308)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76354)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76408)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76440)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76504)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76566)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76608)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76644)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76688)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76722)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76764)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76802)).Classifications.Add(categoryC01)
                ' Add 392. If this method runs twice on one model, each line like this runs again
                ' and hands the same table and category to Add once more. Nothing in this method
                ' checks for that.
                model.Tables(Resources2.StringLookup.GetString(76848)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76880)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76924)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(76976)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(77046)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(77078)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(77110)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(77150)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(77184)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(77230)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(77284)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(77316)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(77372)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(77412)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(77448)).Classifications.Add(categoryC01)
                model.Tables(Resources2.StringLookup.GetString(77516)).Classifications.Add(categoryC01)
                ' Add 408 ends C01's run.
                model.Tables(Resources2.StringLookup.GetString(77582)).Classifications.Add(categoryC01)

                ' categoryC02 is linked to twenty tables.
                model.Tables(Resources2.StringLookup.GetString(77628)).Classifications.Add(categoryC02)
                ' C02's run is Adds 409 to 428.
                model.Tables(Resources2.StringLookup.GetString(77704)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(77788)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(77864)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(77934)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(77990)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78062)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78130)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78186)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78238)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78284)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78340)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78386)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78444)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78492)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78554)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78616)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78684)).Classifications.Add(categoryC02)
                model.Tables(Resources2.StringLookup.GetString(78738)).Classifications.Add(categoryC02)
                ' Add 428 ends C02's run. C01 and C02 together supply 53 of group C's 76 links.
                model.Tables(Resources2.StringLookup.GetString(78782)).Classifications.Add(categoryC02)

                ' categoryC03 is linked to eight tables.
                model.Tables(Resources2.StringLookup.GetString(78858)).Classifications.Add(categoryC03)
                ' C03's run is Adds 429 to 436.
                model.Tables(Resources2.StringLookup.GetString(78918)).Classifications.Add(categoryC03)
                model.Tables(Resources2.StringLookup.GetString(78976)).Classifications.Add(categoryC03)
                model.Tables(Resources2.StringLookup.GetString(79042)).Classifications.Add(categoryC03)
                model.Tables(Resources2.StringLookup.GetString(79082)).Classifications.Add(categoryC03)
                model.Tables(Resources2.StringLookup.GetString(79130)).Classifications.Add(categoryC03)
                model.Tables(Resources2.StringLookup.GetString(79190)).Classifications.Add(categoryC03)
                model.Tables(Resources2.StringLookup.GetString(79258)).Classifications.Add(categoryC03)

                ' categoryC04 is linked to eight tables.
                model.Tables(Resources2.StringLookup.GetString(79318)).Classifications.Add(categoryC04)
                ' C04's run is Adds 437 to 444.
                model.Tables(Resources2.StringLookup.GetString(79352)).Classifications.Add(categoryC04)
                model.Tables(Resources2.StringLookup.GetString(79402)).Classifications.Add(categoryC04)
                model.Tables(Resources2.StringLookup.GetString(79444)).Classifications.Add(categoryC04)
                model.Tables(Resources2.StringLookup.GetString(79484)).Classifications.Add(categoryC04)
                model.Tables(Resources2.StringLookup.GetString(79542)).Classifications.Add(categoryC04)
                model.Tables(Resources2.StringLookup.GetString(79588)).Classifications.Add(categoryC04)
                model.Tables(Resources2.StringLookup.GetString(79646)).Classifications.Add(categoryC04)

                ' categoryC05 is linked to seven tables, closing group C at 76 links (33 + 20 + 8
                ' + 8 + 7).
                model.Tables(Resources2.StringLookup.GetString(79722)).Classifications.Add(categoryC05)
                ' C05's run is Adds 445 to 451.
                model.Tables(Resources2.StringLookup.GetString(79762)).Classifications.Add(categoryC05)
                model.Tables(Resources2.StringLookup.GetString(79810)).Classifications.Add(categoryC05)
                model.Tables(Resources2.StringLookup.GetString(79858)).Classifications.Add(categoryC05)
                model.Tables(Resources2.StringLookup.GetString(79918)).Classifications.Add(categoryC05)
                model.Tables(Resources2.StringLookup.GetString(79990)).Classifications.Add(categoryC05)
                ' Add 451 ends group C. The 105 links still to come all belong to group D.
                model.Tables(Resources2.StringLookup.GetString(80064)).Classifications.Add(categoryC05)

                ' Group D's links start here. categoryD01 is linked to only three tables, the
                ' smallest set in this method.
                model.Tables(Resources2.StringLookup.GetString(80130)).Classifications.Add(categoryD01)
                ' Add 453, D01's second. D01's run is Adds 452 to 454.
                model.Tables(Resources2.StringLookup.GetString(80208)).Classifications.Add(categoryD01)
                model.Tables(Resources2.StringLookup.GetString(80284)).Classifications.Add(categoryD01)

                ' categoryD02 is linked to five tables.
                model.Tables(Resources2.StringLookup.GetString(80332)).Classifications.Add(categoryD02)
                ' D02's run is Adds 455 to 459.
                model.Tables(Resources2.StringLookup.GetString(80380)).Classifications.Add(categoryD02)
                model.Tables(Resources2.StringLookup.GetString(80422)).Classifications.Add(categoryD02)
                model.Tables(Resources2.StringLookup.GetString(80474)).Classifications.Add(categoryD02)
                model.Tables(Resources2.StringLookup.GetString(80534)).Classifications.Add(categoryD02)

                ' categoryD03 is linked to six tables.
                model.Tables(Resources2.StringLookup.GetString(80578)).Classifications.Add(categoryD03)
                ' D03's run is Adds 460 to 465.
                model.Tables(Resources2.StringLookup.GetString(80660)).Classifications.Add(categoryD03)
                model.Tables(Resources2.StringLookup.GetString(80740)).Classifications.Add(categoryD03)
                model.Tables(Resources2.StringLookup.GetString(80818)).Classifications.Add(categoryD03)
                model.Tables(Resources2.StringLookup.GetString(80866)).Classifications.Add(categoryD03)
                model.Tables(Resources2.StringLookup.GetString(80916)).Classifications.Add(categoryD03)

                ' categoryD04 is linked to nineteen tables.
                model.Tables(Resources2.StringLookup.GetString(80978)).Classifications.Add(categoryD04)
                ' D04's run is Adds 466 to 484. A throw on this line would leave 466 links made
                ' and 90 not made.
                model.Tables(Resources2.StringLookup.GetString(81048)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81118)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81174)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81240)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81314)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81396)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81462)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81522)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81580)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81650)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81708)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81762)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81802)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81858)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81920)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(81964)).Classifications.Add(categoryD04)
                model.Tables(Resources2.StringLookup.GetString(82028)).Classifications.Add(categoryD04)
                ' Add 484 ends D04's run. D01 to D04 together have made 33 links.
                model.Tables(Resources2.StringLookup.GetString(82090)).Classifications.Add(categoryD04)

                ' categoryD05 is linked to eight tables.
                model.Tables(Resources2.StringLookup.GetString(82144)).Classifications.Add(categoryD05)
                ' D05's run is Adds 485 to 492.
                model.Tables(Resources2.StringLookup.GetString(82194)).Classifications.Add(categoryD05)
                model.Tables(Resources2.StringLookup.GetString(82236)).Classifications.Add(categoryD05)
                model.Tables(Resources2.StringLookup.GetString(82296)).Classifications.Add(categoryD05)
                model.Tables(Resources2.StringLookup.GetString(82354)).Classifications.Add(categoryD05)
                model.Tables(Resources2.StringLookup.GetString(82412)).Classifications.Add(categoryD05)
                model.Tables(Resources2.StringLookup.GetString(82444)).Classifications.Add(categoryD05)
                model.Tables(Resources2.StringLookup.GetString(82490)).Classifications.Add(categoryD05)

                ' categoryD06 is linked to 31 tables, the largest set in group D.
                model.Tables(Resources2.StringLookup.GetString(82526)).Classifications.Add(categoryD06)
                ' Add 494. D06's run is Adds 493 to 523.
                model.Tables(Resources2.StringLookup.GetString(82586)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(82640)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(82712)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(82756)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(82802)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(82842)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(82894)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(82944)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(82996)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83052)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83096)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83150)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83204)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83260)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83326)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83378)).Classifications.Add(categoryD06)
                ' Add 510, the 18th D06 line. A throw here would leave D06 on 17 tables and 47
                ' links unmade, this one included.
                model.Tables(Resources2.StringLookup.GetString(83416)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83460)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83510)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83564)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83622)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83674)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83728)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83782)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83822)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83876)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83916)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(83968)).Classifications.Add(categoryD06)
                model.Tables(Resources2.StringLookup.GetString(84032)).Classifications.Add(categoryD06)
                ' Add 523 ends D06's run.
                model.Tables(Resources2.StringLookup.GetString(84074)).Classifications.Add(categoryD06)

                ' categoryD07 is linked to four tables.
                model.Tables(Resources2.StringLookup.GetString(84140)).Classifications.Add(categoryD07)
                ' D07's run is Adds 524 to 527.
                model.Tables(Resources2.StringLookup.GetString(84218)).Classifications.Add(categoryD07)
                model.Tables(Resources2.StringLookup.GetString(84282)).Classifications.Add(categoryD07)
                model.Tables(Resources2.StringLookup.GetString(84340)).Classifications.Add(categoryD07)

                ' categoryD08 is linked to 21 tables.
                model.Tables(Resources2.StringLookup.GetString(84398)).Classifications.Add(categoryD08)
                ' D08's run is Adds 528 to 548.
                model.Tables(Resources2.StringLookup.GetString(84482)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(84564)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(84644)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(84722)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(84800)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(84870)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(84944)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(85010)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(85090)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(85158)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(85240)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(85302)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(85370)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(85452)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(85518)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(85592)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(85662)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(85728)).Classifications.Add(categoryD08)
                model.Tables(Resources2.StringLookup.GetString(85806)).Classifications.Add(categoryD08)
                ' Add 548 ends D08's run. Only D09's run remains.
                model.Tables(Resources2.StringLookup.GetString(85876)).Classifications.Add(categoryD08)

                ' categoryD09 is linked to eight tables, closing group D at 105 links (3 + 5 + 6 +
                ' 19 + 8 + 31 + 4 + 21 + 8). After this the If block ends, and the method adds
                ' nothing else to the model.
                model.Tables(Resources2.StringLookup.GetString(85960)).Classifications.Add(categoryD09)
                ' Add 550. D09's run is Adds 549 to 556.
                model.Tables(Resources2.StringLookup.GetString(86022)).Classifications.Add(categoryD09)
                model.Tables(Resources2.StringLookup.GetString(86060)).Classifications.Add(categoryD09)
                model.Tables(Resources2.StringLookup.GetString(86092)).Classifications.Add(categoryD09)
                model.Tables(Resources2.StringLookup.GetString(86182)).Classifications.Add(categoryD09)
                model.Tables(Resources2.StringLookup.GetString(86234)).Classifications.Add(categoryD09)
                model.Tables(Resources2.StringLookup.GetString(86288)).Classifications.Add(categoryD09)
                ' Add 556, the last link. Reaching the line after this one means every lookup,
                ' helper call and Add in the If block returned without throwing.
                model.Tables(Resources2.StringLookup.GetString(86324)).Classifications.Add(categoryD09)

            End If

        End Sub

#End Region 'TypeObject Classification Hierarchy

    End Class
End Namespace
