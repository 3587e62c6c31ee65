' Builds part of an inheritance-hierarchy classification in a model's cube and then registers
' classifications against the entity table. One shared method works in two phases, and both read
' and change `model.Cube.Classifications`. The first phase looks up the root and existing classes
' by key, creates new classes under looked-up parents with `CL.AddClass`, and obtains IFC2x3
' classifications under a given parent. The second phase passes those objects, in a fixed order,
' to `AddClassificationToEntityTable`. Every parent must be fetched or created before any call
' that receives it, so the first phase's statement order is part of the result.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports CL = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Classifications

Namespace Simplebim.Developer.Core.Libraries.IFC4
    Partial Public Class Ifc2x3Merge

#Region "IFC2x3 inheritance hierarchy classifications"
        ''' <summary>
        ''' MergeIfc2x3InheritanceHierarchyClassification
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Shared Sub MergeIfc2x3InheritanceHierarchyClassification(ByVal model As DataModel.Model)
            ' `rootClass` is the parent passed to most of the
            ' `IFC2x3.Classifications.GetInheritanceHierarchyClassification` calls below (22 of
            ' 30), so it must be fetched first. `DirectCast` throws `InvalidCastException` if the
            ' stored item is not a `SemanticClassification`; a `Nothing` item passes through as
            ' `Nothing`.
            Dim rootClass As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyRootKey()), SemanticClassification)
            ' Each `CL.GetInheritanceHierarchyKey` lookup reads the cube at the moment it runs.
            ' Lookups placed after an `AddClass` call therefore see the cube as that call left it.
            ' Lookups placed before it do not.
            Dim parentClass1 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            ' The class returned here is not kept in any variable. Any later use of it can only
            ' come from a lookup in `model.Cube.Classifications`, which is why this call must stay
            ' ahead of the lookups that follow.
            CL.AddClass(model.Cube, "", "", parentClass1)
            ' `parentClass2` is declared as `ClassificationBase` but cast to
            ' `SemanticClassification`, so a wrong item type still fails at this cast. It is the
            ' shared parent for the next two `AddClass` calls.
            Dim parentClass2 As ClassificationBase = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            ' Each `AddClass` result is cast to `SemanticClassification`. Up to `addedClass8`,
            ' every created class hangs under the parent fetched just before it. `parentClass4` is
            ' the only other parent that receives two classes.
            Dim addedClass1 As SemanticClassification = DirectCast(CL.AddClass(model.Cube, "", "", parentClass2), SemanticClassification)
            Dim addedClass2 As SemanticClassification = DirectCast(CL.AddClass(model.Cube, "", "", parentClass2), SemanticClassification)
            ' This fetch-parent-then-add pattern repeats through `parentClass7`. Moving a lookup
            ' below the `AddClass` that uses its variable would pass `Nothing` or a stale value as
            ' the parent.
            Dim parentClass3 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            Dim addedClass3 As SemanticClassification = DirectCast(CL.AddClass(model.Cube, "", "", parentClass3), SemanticClassification)
            Dim parentClass4 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            Dim addedClass4 As SemanticClassification = DirectCast(CL.AddClass(model.Cube, "", "", parentClass4), SemanticClassification)
            Dim addedClass5 As SemanticClassification = DirectCast(CL.AddClass(model.Cube, "", "", parentClass4), SemanticClassification)
            Dim parentClass5 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            Dim addedClass6 As SemanticClassification = DirectCast(CL.AddClass(model.Cube, "", "", parentClass5), SemanticClassification)
            Dim parentClass6 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            Dim addedClass7 As SemanticClassification = DirectCast(CL.AddClass(model.Cube, "", "", parentClass6), SemanticClassification)
            Dim parentClass7 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            Dim addedClass8 As SemanticClassification = DirectCast(CL.AddClass(model.Cube, "", "", parentClass7), SemanticClassification)
            ' `existingClass` variables hold classes that are only looked up, never created in
            ' this method. Several of them are later passed as parents, for example
            ' `existingClass2` at the `ifc2x3Class16` and `ifc2x3Class24` calls.
            Dim existingClass1 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            Dim existingClass2 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            ' Each `GetInheritanceHierarchyClassification` call receives the model, two strings
            ' and a parent classification as its fourth argument. Here the parent is `rootClass`.
            Dim ifc2x3Class1 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim ifc2x3Class2 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim ifc2x3Class3 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim existingClass3 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            ' One of the eight calls whose parent is not `rootClass`. `existingClass3` is looked
            ' up on the line above, and that lookup must stay above this call.
            Dim ifc2x3Class4 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", existingClass3)
            Dim ifc2x3Class5 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim ifc2x3Class6 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim ifc2x3Class7 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim ifc2x3Class8 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim ifc2x3Class9 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim existingClass4 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            Dim existingClass5 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            Dim existingClass6 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            Dim ifc2x3Class10 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim ifc2x3Class11 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim ifc2x3Class12 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim ifc2x3Class13 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim existingClass7 As SemanticClassification = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            Dim ifc2x3Class14 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            Dim ifc2x3Class15 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            ' `existingClass2` was looked up near the top of the method and is reused here as the
            ' parent. `ifc2x3Class16` in turn becomes the parent for `ifc2x3Class17`, so these two
            ' calls must keep this order.
            Dim ifc2x3Class16 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", existingClass2)
            ' These variables are declared without a value and assigned one by one below. Each is
            ' set before the `Classification` region reads it. A variable used before its
            ' assignment would hold `Nothing`.
            Dim ifc2x3Class18, existingClass8, existingClass9, existingClass10, existingClass11, existingClass12, existingClass13, ifc2x3Class19, existingClass14, existingClass15, ifc2x3Class20, ifc2x3Class22, ifc2x3Class23, ifc2x3Class24, ifc2x3Class25, ifc2x3Class26, existingClass16, existingClass17, ifc2x3Class27, existingClass18, ifc2x3Class28, ifc2x3Class29, ifc2x3Class30 As SemanticClassification
            ' `ifc2x3Class17` is a second level below `ifc2x3Class16`. The chain is
            ' `existingClass2` → `ifc2x3Class16` → `ifc2x3Class17`.
            Dim ifc2x3Class17 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", ifc2x3Class16)
            ifc2x3Class18 = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            existingClass8 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            existingClass9 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            existingClass10 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            existingClass11 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            existingClass12 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            existingClass13 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            ' Uses `existingClass13`, assigned on the line above, as the parent. That assignment
            ' must stay ahead of this call.
            ifc2x3Class19 = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", existingClass13)
            existingClass14 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            ' From here on, some `addedClass` variables are reassigned from a cube lookup. The
            ' reference that `AddClass` returned earlier is replaced by whatever this lookup
            ' returns, and every later use of the variable sees the lookup result.
            addedClass2 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            existingClass15 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            ' The parent passed on the next line is this lookup's result, not the object
            ' `AddClass` returned earlier. Swapping these two lines would change which object
            ' `ifc2x3Class20` is given as its parent.
            addedClass1 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            ifc2x3Class20 = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", addedClass1)
            ' Second link in a chain: `addedClass1` (as looked up above) → `ifc2x3Class20` →
            ' `ifc2x3Class21`. `ifc2x3Class21` is the one registered twice below.
            Dim ifc2x3Class21 As SemanticClassification = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", ifc2x3Class20)
            ifc2x3Class22 = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            ' `addedClass2` here is the value assigned by the lookup a few lines up, which must
            ' remain before this call.
            ifc2x3Class23 = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", addedClass2)
            ' `addedClass3` through `addedClass8` are reassigned in the same way. Their later uses
            ' in the `Classification` region see these lookup results.
            addedClass3 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            ifc2x3Class24 = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", existingClass2)
            ifc2x3Class25 = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            ifc2x3Class26 = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            addedClass4 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            existingClass16 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            existingClass17 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            addedClass5 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            addedClass6 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            ifc2x3Class27 = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            addedClass7 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            addedClass8 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            existingClass18 = DirectCast(model.Cube.Classifications.Item(CL.GetInheritanceHierarchyKey("")), SemanticClassification)
            ifc2x3Class28 = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            ifc2x3Class29 = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)
            ifc2x3Class30 = IFC2x3.Classifications.GetInheritanceHierarchyClassification(model, "", "", rootClass)

#Region "Classification"
            ' Runs 96 `AddClassificationToEntityTable` calls, each passing a string, a
            ' classification and the model. All classification variables read here are assigned in
            ' the phase above. The same object may appear in several calls, each a separate call
            ' with its own first argument.
            AddClassificationToEntityTable("", existingClass1, model)
            AddClassificationToEntityTable("", existingClass2, model)
            AddClassificationToEntityTable("", ifc2x3Class1, model)
            AddClassificationToEntityTable("", ifc2x3Class2, model)
            AddClassificationToEntityTable("", ifc2x3Class3, model)
            AddClassificationToEntityTable("", existingClass3, model)
            AddClassificationToEntityTable("", ifc2x3Class4, model)
            AddClassificationToEntityTable("", ifc2x3Class5, model)
            AddClassificationToEntityTable("", ifc2x3Class6, model)
            AddClassificationToEntityTable("", ifc2x3Class7, model)
            AddClassificationToEntityTable("", ifc2x3Class8, model)
            AddClassificationToEntityTable("", ifc2x3Class9, model)
            AddClassificationToEntityTable("", existingClass4, model)
            AddClassificationToEntityTable("", existingClass5, model)
            AddClassificationToEntityTable("", existingClass6, model)
            AddClassificationToEntityTable("", ifc2x3Class10, model)
            AddClassificationToEntityTable("", ifc2x3Class11, model)
            AddClassificationToEntityTable("", ifc2x3Class12, model)
            AddClassificationToEntityTable("", ifc2x3Class13, model)
            ' `existingClass7` is passed in two consecutive calls. Each call stands on its own
            ' with its own first argument.
            AddClassificationToEntityTable("", existingClass7, model)
            AddClassificationToEntityTable("", existingClass7, model)
            AddClassificationToEntityTable("", ifc2x3Class14, model)
            AddClassificationToEntityTable("", existingClass2, model)
            AddClassificationToEntityTable("", ifc2x3Class15, model)
            AddClassificationToEntityTable("", existingClass2, model)
            ' Five consecutive calls pass `ifc2x3Class17`, the second-level class under
            ' `ifc2x3Class16`. The call for `ifc2x3Class16` itself follows them.
            AddClassificationToEntityTable("", ifc2x3Class17, model)
            AddClassificationToEntityTable("", ifc2x3Class17, model)
            AddClassificationToEntityTable("", ifc2x3Class17, model)
            AddClassificationToEntityTable("", ifc2x3Class17, model)
            AddClassificationToEntityTable("", ifc2x3Class17, model)
            AddClassificationToEntityTable("", ifc2x3Class16, model)
            AddClassificationToEntityTable("", ifc2x3Class18, model)
            AddClassificationToEntityTable("", ifc2x3Class18, model)
            AddClassificationToEntityTable("", ifc2x3Class18, model)
            AddClassificationToEntityTable("", existingClass8, model)
            AddClassificationToEntityTable("", existingClass9, model)
            AddClassificationToEntityTable("", existingClass10, model)
            AddClassificationToEntityTable("", existingClass11, model)
            AddClassificationToEntityTable("", existingClass12, model)
            AddClassificationToEntityTable("", existingClass13, model)
            AddClassificationToEntityTable("", ifc2x3Class19, model)
            AddClassificationToEntityTable("", existingClass14, model)
            ' The list returns to classes registered earlier, such as `existingClass12` and
            ' `existingClass5`. Calls are not grouped by classification, so an entry is found by
            ' its position rather than by variable.
            AddClassificationToEntityTable("", existingClass12, model)
            AddClassificationToEntityTable("", existingClass5, model)
            AddClassificationToEntityTable("", addedClass2, model)
            AddClassificationToEntityTable("", existingClass15, model)
            AddClassificationToEntityTable("", existingClass2, model)
            AddClassificationToEntityTable("", existingClass13, model)
            AddClassificationToEntityTable("", addedClass2, model)
            AddClassificationToEntityTable("", existingClass5, model)
            AddClassificationToEntityTable("", existingClass10, model)
            AddClassificationToEntityTable("", addedClass2, model)
            ' `addedClass1` here is the value from its cube lookup, the same object used as the
            ' parent of `ifc2x3Class20`.
            AddClassificationToEntityTable("", addedClass1, model)
            AddClassificationToEntityTable("", ifc2x3Class21, model)
            AddClassificationToEntityTable("", ifc2x3Class21, model)
            AddClassificationToEntityTable("", addedClass2, model)
            AddClassificationToEntityTable("", ifc2x3Class22, model)
            AddClassificationToEntityTable("", addedClass2, model)
            AddClassificationToEntityTable("", ifc2x3Class23, model)
            AddClassificationToEntityTable("", ifc2x3Class23, model)
            AddClassificationToEntityTable("", addedClass3, model)
            AddClassificationToEntityTable("", existingClass2, model)
            AddClassificationToEntityTable("", ifc2x3Class24, model)
            AddClassificationToEntityTable("", addedClass2, model)
            AddClassificationToEntityTable("", addedClass3, model)
            AddClassificationToEntityTable("", addedClass2, model)
            AddClassificationToEntityTable("", existingClass5, model)
            AddClassificationToEntityTable("", ifc2x3Class25, model)
            AddClassificationToEntityTable("", ifc2x3Class26, model)
            ' `addedClass4` appears in three calls in this stretch. As with the others, it refers
            ' to the lookup result, not to the class `AddClass` returned.
            AddClassificationToEntityTable("", addedClass4, model)
            AddClassificationToEntityTable("", addedClass4, model)
            AddClassificationToEntityTable("", existingClass16, model)
            AddClassificationToEntityTable("", existingClass16, model)
            AddClassificationToEntityTable("", existingClass17, model)
            AddClassificationToEntityTable("", existingClass17, model)
            AddClassificationToEntityTable("", addedClass5, model)
            AddClassificationToEntityTable("", addedClass6, model)
            AddClassificationToEntityTable("", addedClass4, model)
            AddClassificationToEntityTable("", ifc2x3Class27, model)
            AddClassificationToEntityTable("", addedClass1, model)
            AddClassificationToEntityTable("", existingClass5, model)
            AddClassificationToEntityTable("", existingClass5, model)
            ' `existingClass13`, also the parent of `ifc2x3Class19`, is passed in four calls in
            ' this stretch, alongside further calls for `existingClass5`.
            AddClassificationToEntityTable("", existingClass13, model)
            AddClassificationToEntityTable("", existingClass13, model)
            AddClassificationToEntityTable("", existingClass13, model)
            AddClassificationToEntityTable("", existingClass5, model)
            AddClassificationToEntityTable("", existingClass13, model)
            AddClassificationToEntityTable("", addedClass7, model)
            AddClassificationToEntityTable("", addedClass8, model)
            AddClassificationToEntityTable("", existingClass18, model)
            AddClassificationToEntityTable("", ifc2x3Class28, model)
            AddClassificationToEntityTable("", addedClass2, model)
            AddClassificationToEntityTable("", ifc2x3Class29, model)
            AddClassificationToEntityTable("", existingClass5, model)
            AddClassificationToEntityTable("", ifc2x3Class30, model)
            ' The last call again passes `addedClass2`, which appears in nine calls in total, more
            ' than any other variable in this list.
            AddClassificationToEntityTable("", addedClass2, model)
#End Region

        End Sub

#End Region

    End Class
End Namespace
