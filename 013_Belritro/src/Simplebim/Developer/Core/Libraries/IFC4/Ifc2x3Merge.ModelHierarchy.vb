' Links the tables of a data model to model hierarchy classifications in one shared method of a
' partial class. Two semantic classifications are first fetched from the model's cube. They serve
' as parents for seven further classifications built through the IFC2x3 classification helper. The
' rest of the method adds a classification to each table, addressed by numeric id: either one of
' these locals or a classification looked up directly in the cube by hierarchy key. The parent
' lookups must run before the helper calls that take them, and because the locals are reused, one
' classification instance ends up on many tables.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.UI
Imports Belritro.Simplebim.Developer.Core.DataCube.Attributes
Imports Belritro.Simplebim.Developer.Core.DataCube.Paths
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Ifc2x3Merge

    ''' <summary>
    ''' The model must hold every table id used below, and its cube must hold every hierarchy key.
    ''' There is no check, Try block or rollback around the calls, so if one call throws, every
    ''' addition made before it stays in place and no later line runs.
    ''' </summary>
    Public Shared Sub MergeIfc2x3ModelHierarchyClassification(model As DataCube.DataModel.Model)

        ' cube is a local alias for model.Cube, used by all later key lookups. The two lookups
        ' just below still read model.Cube directly.
        Dim cube As DataCube.Cube = model.Cube

        ' DirectCast is used rather than TryCast, so an item found under the key that is not a
        ' SemanticClassification raises InvalidCastException instead of turning into Nothing.
        ' These two must be fetched first because they are the parent argument of the helper calls
        ' below: assembliesC for six of them and productsC for teamC.
        Dim assembliesC = DirectCast(model.Cube.Classifications.Item(Classifications.GetModelHierarchyKey(268436)), SemanticClassification)
        Dim productsC = DirectCast(model.Cube.Classifications.Item(Classifications.GetModelHierarchyKey(264656)), SemanticClassification)

        ' Each call passes the model, two numeric keys and a parent classification. For example,
        ' unitsC is built from 61202 and 61216 under assembliesC and is then attached to table
        ' 61394. The results are held in locals so the same instance can be added to several
        ' tables further down.
        Dim unitsC = IFC2x3.Classifications.GetModelHierarchyClassification(model, 61202, 61216, assembliesC)
        Dim teamC = IFC2x3.Classifications.GetModelHierarchyClassification(model, 54104, 61218, productsC)
        Dim drawingsC = IFC2x3.Classifications.GetModelHierarchyClassification(model, 57430, 61256, assembliesC)
        Dim constructionsC = IFC2x3.Classifications.GetModelHierarchyClassification(model, 58166, 61282, assembliesC)
        Dim propertiesC = IFC2x3.Classifications.GetModelHierarchyClassification(model, 58752, 61298, assembliesC)
        Dim classificationsC = IFC2x3.Classifications.GetModelHierarchyClassification(model, 58832, 61322, assembliesC)
        Dim actorsC = IFC2x3.Classifications.GetModelHierarchyClassification(model, 58138, 61346, assembliesC)

        ' Table 61370 gets a classification taken straight from the cube by hierarchy key 35360,
        ' not one of the helper-built locals.
        model.Tables.Item(61370).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(35360)))

        ' Each helper result is converted with CType to ClassificationBase before Add. These seven
        ' lines give each helper-built classification its own table, in the same order as the
        ' helper calls above.
        model.Tables.Item(61394).Classifications.Add(CType(unitsC, ClassificationBase))
        model.Tables.Item(61494).Classifications.Add(CType(teamC, ClassificationBase))
        model.Tables.Item(61540).Classifications.Add(CType(drawingsC, ClassificationBase))
        model.Tables.Item(61590).Classifications.Add(CType(constructionsC, ClassificationBase))
        model.Tables.Item(61612).Classifications.Add(CType(propertiesC, ClassificationBase))
        model.Tables.Item(61654).Classifications.Add(CType(classificationsC, ClassificationBase))
        model.Tables.Item(61710).Classifications.Add(CType(actorsC, ClassificationBase))

        ' productsC, the parent of teamC, is itself attached here and again to tables 2261930 and
        ' 2663522, so three tables share this instance. assembliesC, by contrast, is never
        ' attached to any table and serves only as a parent.
        model.Tables.Item(61470).Classifications.Add(CType(productsC, ClassificationBase))

        ' An inline array of three tables lets one loop add propertiesC to each. Counting 61612
        ' above and the later tables, propertiesC is linked to thirteen tables, more than any
        ' other local.
        For Each t As DataCube.DataModel.Table In {model.Tables.Item(107660), model.Tables.Item(107692), model.Tables.Item(9649412)}
            t.Classifications.Add(CType(propertiesC, ClassificationBase))
        Next

        ' From here on, each line pairs one table id with one classification: either a local from
        ' above or a fresh cube lookup by hierarchy key. Several keys repeat, so a single cube
        ' entry becomes linked to many tables.
        model.Tables.Item(9420694).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(112684)))
        model.Tables.Item(61834).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(110096)))
        model.Tables.Item(9656281).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(34918)))
        model.Tables.Item(9656610).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(9393)))
        model.Tables.Item(107810).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(135802)))
        model.Tables.Item(9656809).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(9708)))
        model.Tables.Item(9656887).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(31249)))
        ' Key 31249 is looked up again for each of tables 9656887, 9657000 and 9657083 rather than
        ' being held in a local the way the helper results are.
        model.Tables.Item(9657000).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(31249)))
        model.Tables.Item(9657083).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(31249)))
        ' These two tables join productsC, bringing its count to three together with 61470.
        model.Tables.Item(2261930).Classifications.Add(CType(productsC, ClassificationBase))
        model.Tables.Item(2663522).Classifications.Add(CType(productsC, ClassificationBase))
        model.Tables.Item(9657259).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32374)))
        model.Tables.Item(9657327).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(30990)))
        model.Tables.Item(9657405).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(30990)))
        model.Tables.Item(9657535).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32374)))
        model.Tables.Item(9657634).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(33336)))
        model.Tables.Item(9657648).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(33336)))
        ' Six consecutive tables, 107976 through 108318, are added to the propertiesC group,
        ' alongside the three from the loop and 61612.
        model.Tables.Item(107976).Classifications.Add(CType(propertiesC, ClassificationBase))
        model.Tables.Item(108028).Classifications.Add(CType(propertiesC, ClassificationBase))
        model.Tables.Item(108112).Classifications.Add(CType(propertiesC, ClassificationBase))
        model.Tables.Item(108164).Classifications.Add(CType(propertiesC, ClassificationBase))
        model.Tables.Item(108246).Classifications.Add(CType(propertiesC, ClassificationBase))
        model.Tables.Item(108318).Classifications.Add(CType(propertiesC, ClassificationBase))
        model.Tables.Item(108384).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(11462)))
        model.Tables.Item(9657913).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(30260)))
        model.Tables.Item(9660861).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(31250)))
        model.Tables.Item(9658000).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(9708)))
        model.Tables.Item(564004).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(31322)))
        model.Tables.Item(564072).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(31250)))
        model.Tables.Item(563806).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(138726)))
        model.Tables.Item(564136).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(31322)))
        model.Tables.Item(9646154).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(33140)))
        model.Tables.Item(563970).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(33670)))
        model.Tables.Item(564218).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(39722)))
        model.Tables.Item(564554).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(39722)))
        model.Tables.Item(564718).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(40450)))
        model.Tables.Item(564868).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(18694)))
        model.Tables.Item(573160).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(18694)))
        model.Tables.Item(568344).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32374)))
        model.Tables.Item(568420).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32374)))
        model.Tables.Item(568494).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32374)))
        model.Tables.Item(568564).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32374)))
        model.Tables.Item(568600).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(31492)))
        model.Tables.Item(568630).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(38594)))
        model.Tables.Item(568704).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(38594)))
        model.Tables.Item(568788).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(38594)))
        ' Table 9661822 is the second table given constructionsC, after 61590. The same mix of a
        ' helper-built local between cube lookups recurs for drawingsC on 571832.
        model.Tables.Item(9661822).Classifications.Add(CType(constructionsC, ClassificationBase))
        model.Tables.Item(568838).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(38594)))
        model.Tables.Item(571832).Classifications.Add(CType(drawingsC, ClassificationBase))
        model.Tables.Item(569006).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(34918)))
        model.Tables.Item(569050).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(34918)))
        model.Tables.Item(569122).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(34918)))
        model.Tables.Item(569178).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(34918)))

        ' Table 569268 is another propertiesC table. Table 569330 is the second actorsC table,
        ' after 61710.
        model.Tables.Item(569268).Classifications.Add(CType(propertiesC, ClassificationBase))
        model.Tables.Item(569330).Classifications.Add(CType(actorsC, ClassificationBase))
        model.Tables.Item(569406).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(34918)))
        model.Tables.Item(569476).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(33570)))
        ' Key 32784 is the most repeated cube key. Thirteen tables from 569640 through 670542
        ' receive it, and only the propertiesC line for 9662541 breaks the run.
        model.Tables.Item(569640).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(569700).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(569784).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(569886).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(569950).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(570016).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(570032).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(9662541).Classifications.Add(CType(propertiesC, ClassificationBase))
        model.Tables.Item(570092).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(570152).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(668922).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(1256498).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(670456).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(670542).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32784)))
        model.Tables.Item(670600).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(15988)))
        ' Key 33570 links three tables in all: 569476, this one and 1256534 just below. Grouping
        ' follows the key value, not adjacent table ids.
        model.Tables.Item(9663003).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(33570)))

        model.Tables.Item(1256534).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(33570)))
        model.Tables.Item(1256694).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(34294)))
        model.Tables.Item(1256766).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(138726)))

        ' Key 32374 reaches eight tables across the method, from 9657259 near the top to 1258276
        ' below. Key 30990 covers five tables, three of them here.
        model.Tables.Item(1257260).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32374)))
        model.Tables.Item(1257454).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(37318)))
        model.Tables.Item(1257752).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(33670)))
        model.Tables.Item(1257942).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(34918)))
        model.Tables.Item(1257988).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(30990)))
        model.Tables.Item(1258078).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(30990)))
        model.Tables.Item(1258214).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(30990)))
        model.Tables.Item(1258276).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(32374)))

        model.Tables.Item(1258920).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(34536)))


        ' Tables 9496322 and 9496592 both get key 11660, which is used nowhere else in the method.
        model.Tables.Item(9496322).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(11660)))
        model.Tables.Item(9496592).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(11660)))

        model.Tables.Item(1258466).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(37318)))
        model.Tables.Item(1258512).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(18694)))

        ' Lines that use a cube lookup depend on nothing earlier in the method. Lines that use a
        ' local must stay after that local is assigned. Apart from that, this method imposes no
        ' order on the Add calls, so a new table link can be added as one more line.
        model.Tables.Item(1258906).Classifications.Add(cube.Classifications.Item(Classifications.GetModelHierarchyKey(35980)))

    End Sub

End Class
End Namespace
