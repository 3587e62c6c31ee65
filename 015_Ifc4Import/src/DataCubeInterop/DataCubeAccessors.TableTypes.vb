Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports System.Runtime.CompilerServices

Namespace DataCubeInterop
   Partial Friend Class DataCubeAccessors

      ''' <summary>
      ''' Marks a fixed list of table names in tableTypes as TableType._Time, in place, and returns
      ''' nothing. The caller's dictionary is the only output. The method never removes a key, and
      ''' the only value it ever writes is TableType._Time. A key it does not name keeps whatever
      ''' type it had. NoInlining keeps the JIT from folding this body into a caller, so the method
      ''' is always called as its own frame.
      ''' </summary>
      <MethodImpl(MethodImplOptions.NoInlining)>
      Friend Shared Sub AssignDefaultTableTypes(tableTypes As Dictionary(Of String, TableType))
         ' Everything below depends on this switch. When IsEnabled(156) is False the dictionary is
         ' left exactly as passed, including the names that are otherwise always set. In that case
         ' a Nothing tableTypes also passes without error. When the switch is on, a Nothing
         ' tableTypes throws NullReferenceException at the first ContainsKey.
         If FeatureFlags.StringLookup.IsEnabled(156) _
            Then
            ' This is the first of thirty conditional steps, running through the pair at
            ' 16866/16912. Each step reads one name to test and a separate name to write. The test
            ' (14258 here) and the write (14304 here) come from different GetString indices.
            ' Changing either index changes that step's gate on its own. A step never adds a key
            ' that fails its test, and when the test passes, any earlier type on the written key
            ' is overwritten with _Time. ContainsKey compares with the dictionary's own comparer,
            ' which the caller picks. So whether a differently cased name counts as present
            ' depends on how the dictionary was built, not on this method.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(14258)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(14304)) = TableType._Time
            ' Each conditional step stands alone. The result of one test never affects another, so
            ' these thirty pairs can be reordered without changing the outcome.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(14350)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(14396)) = TableType._Time
            ' In a single-line If, the Then part runs only when the test is True. So when this
            ' step's tested name is absent, GetString(14470) is never called, and any exception
            ' that lookup could raise appears only on calls where the test passes. The same holds
            ' for every conditional step: each write lookup runs only behind its own test.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(14442)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(14470)) = TableType._Time
            ' Worked example for this step: tableTypes holds the key from GetString(14498) with
            ' some other type, the key from GetString(14544) is absent, and the two lookups give
            ' different strings. The tested key keeps its type, a new key from 14544 is added with
            ' _Time, and Count grows by one. If the 14544 key were already present, Count would
            ' stay the same and only its value would change.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(14498)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(14544)) = TableType._Time
            ' In the reverse case, the name from GetString(14590) is missing but the name from
            ' GetString(14650) is present. This step then leaves the latter's type untouched. Only
            ' a later line in this method that writes the same name, if one exists, can still
            ' change it.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(14590)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(14650)) = TableType._Time
            ' Each conditional step adds at most one entry. The thirty steps together can
            ' therefore grow Count by at most thirty, and only on a call where the caller already
            ' supplied the tested names.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(14710)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(14756)) = TableType._Time
            ' The test looks only at whether the key exists. Its current value plays no part,
            ' whether it is _Time or any other TableType. The step never reads the value stored
            ' under either name.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(14802)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(14860)) = TableType._Time
            ' The two lookups for a step may return strings that the dictionary's comparer treats
            ' as equal. In that case the step can never add a key and only retypes the key it just
            ' found. Whether this happens for any pair depends on what GetString returns, not on
            ' this code.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(14918)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(14962)) = TableType._Time
            ' The conditional steps need the caller to put its table names into tableTypes before
            ' calling. A name added after this method returns never triggers the matching write,
            ' because the tests run once, here.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(15006)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(15050)) = TableType._Time
            ' Adding a key invalidates any enumerator open over the same Dictionary. This method
            ' must therefore not be called from inside a For Each over tableTypes: once a passing
            ' step or the block below adds an entry, the next MoveNext throws
            ' InvalidOperationException.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(15094)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(15136)) = TableType._Time
            ' Each step costs one hash lookup for the test and, when the test passes, one more for
            ' the write, plus one or two GetString calls. On average this cost does not depend on
            ' how many entries tableTypes already holds.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(15178)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(15236)) = TableType._Time
            ' To drop a conditional rule, remove both of its lines together. The If and its Then
            ' continuation form one statement across the line break, so deleting only one of the
            ' two lines leaves code that does not compile.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(15294)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(15336)) = TableType._Time
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(15378)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(15422)) = TableType._Time
            ' Removing a pair changes only whether its write name gets _Time. Except in the
            ' equal-strings case above, a step never writes its own tested name, so that entry is
            ' untouched either way.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(15466)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(15514)) = TableType._Time
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(15562)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(15606)) = TableType._Time
            ' A worked count for the conditional block alone: a caller passes 10 entries. Exactly
            ' 3 of them are tested names whose paired write names are new and distinct from each
            ' other. This block then ends with 13 entries, before the unconditional writes below
            ' add more.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(15650)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(15690)) = TableType._Time
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(15730)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(15748)) = TableType._Time
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(15766)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(15798)) = TableType._Time
            ' To add a conditional rule, write another If pair in the same shape. It can go
            ' anywhere among these steps, but it must stay above the unconditional block, for the
            ' reason noted at the last steps before that block.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(15830)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(15876)) = TableType._Time
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(15922)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(15968)) = TableType._Time
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(16014)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(16062)) = TableType._Time
            ' The keys are Strings and the values are the TableType enumeration, so each write
            ' stores a plain value. A later change to one entry never reaches any other entry that
            ' also holds _Time.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(16110)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(16142)) = TableType._Time
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(16174)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(16218)) = TableType._Time
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(16262)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(16302)) = TableType._Time
            ' After the method returns, a write name from these steps is sure to map to _Time only
            ' in two cases. Either its test passed on this call or an earlier one, or the same
            ' name also appears among the unconditional writes below.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(16342)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(16372)) = TableType._Time
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(16402)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(16436)) = TableType._Time
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(16470)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(16532)) = TableType._Time
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(16594)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(16662)) = TableType._Time
            ' The conditional steps run before the unconditional block, and that order matters.
            ' Suppose a tested name is also among the 413 names written below. On a first call
            ' with a dictionary that lacks it, the test fails. On a second call it passes, because
            ' the first call added that name. A repeated call can therefore add a write name that
            ' the first call did not, and moving the step below the block would make it pass even
            ' on the first call.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(16730)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(16798)) = TableType._Time
            ' This is the last conditional step. Everything from the next line on is written
            ' whether or not the name is already in the dictionary.
            If tableTypes.ContainsKey(FeatureFlags.StringLookup.GetString(16866)) _
               Then tableTypes(FeatureFlags.StringLookup.GetString(16912)) = TableType._Time
            ' From here to the end, 413 names are set to _Time without any check. Setting through
            ' the Dictionary indexer adds the key when it is missing and replaces the value when
            ' it is present. A name that appears twice therefore causes no error, because the
            ' later write stores the same value. Worked example: a dictionary with 5 entries, none
            ' of them named anywhere in this method, ends with 5 + 413 = 418 entries if all 413
            ' names differ, and with fewer if any repeat. A name already set by one of the thirty
            ' conditional steps is simply written again with the same value.
            tableTypes(FeatureFlags.StringLookup.GetString(16958)) = TableType._Time
            ' Every write in this block stores the same constant, so the order of these lines has
            ' no effect on the final contents. Only the set of names matters when adding or
            ' removing lines.
            tableTypes(FeatureFlags.StringLookup.GetString(16994)) = TableType._Time
            ' IsEnabled(156) is read once, at entry. Once execution is inside this block, every
            ' name below is written even if the flag changes while the method runs. A call that
            ' began with the flag off changes nothing.
            tableTypes(FeatureFlags.StringLookup.GetString(17014)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17042)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17068)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17102)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17134)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17172)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17218)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17258)) = TableType._Time
            ' GetString call count for one call with the flag on: the 30 tests always run, each
            ' passing step adds one write lookup, and the unconditional writes add 413. That gives
            ' between 443 and 473 calls. Nothing is cached here, so each call to this method
            ' repeats all of them.
            tableTypes(FeatureFlags.StringLookup.GetString(17308)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17366)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17386)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17414)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17444)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17478)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17504)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17564)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17620)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17686)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17706)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17768)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17818)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17876)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17894)) = TableType._Time
            ' The caller may have built tableTypes with a case-insensitive comparer and already
            ' hold a name that differs from a written name only by case. The indexer then replaces
            ' the value but keeps the stored key with the caller's casing, and no second entry is
            ' created. With the default ordinal comparer, the two spellings are separate keys and
            ' the dictionary grows by one.
            tableTypes(FeatureFlags.StringLookup.GetString(17936)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17962)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(17994)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18016)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18046)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18072)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18120)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18176)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18226)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18284)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18322)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18360)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18382)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18412)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18454)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18502)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18558)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18606)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18662)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18696)) = TableType._Time
            ' Any type the caller stored beforehand under one of these names is lost here. A
            ' caller that needs a different type for such a name has to set it after this method
            ' returns, because setting it before has no effect.
            tableTypes(FeatureFlags.StringLookup.GetString(18738)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18772)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18814)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18864)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18888)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18920)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18944)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(18976)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19030)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19072)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19106)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19148)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19186)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19242)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19260)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19286)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19308)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19354)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19384)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19440)) = TableType._Time
            ' tableTypes is passed ByVal, but it is a reference to a Dictionary. The writes
            ' therefore change the very object the caller holds, and any other code holding a
            ' reference to that dictionary sees the changes at once.
            tableTypes(FeatureFlags.StringLookup.GetString(19504)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19544)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19600)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19648)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19678)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19716)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19744)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19780)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19848)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19924)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(19990)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20064)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20128)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20200)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20250)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20280)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20318)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20366)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20434)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20464)) = TableType._Time
            ' Adding up to 413 keys can make the Dictionary resize its internal storage several
            ' times. Resizing changes only capacity, never which keys or values it holds. A caller
            ' that knows the final size can pass a capacity when it creates the dictionary.
            tableTypes(FeatureFlags.StringLookup.GetString(20502)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20536)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20578)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20604)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20638)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20666)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20692)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20726)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20760)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20802)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20834)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20874)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20896)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20926)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(20970)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21014)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21066)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21128)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21198)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21246)) = TableType._Time
            ' A worked example with empty input: every ContainsKey in the conditional steps
            ' returns False, so none of the thirty writes happen. The method ends with exactly one
            ' entry per distinct name from the lines in this block, all mapped to _Time. That is
            ' 413 entries when no two lookups repeat a name.
            tableTypes(FeatureFlags.StringLookup.GetString(21308)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21356)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21412)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21468)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21510)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21556)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21604)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21648)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21666)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21716)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21764)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21806)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21834)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21860)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21892)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21932)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(21964)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22004)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22038)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22080)) = TableType._Time
            ' The final Count is the size of the union of three sets: the caller's keys, the write
            ' names of passing steps and the names in this block. Example: 20 caller keys, 4 of
            ' them among 413 distinct names here, and no passing step adds a key outside the
            ' block. The result is 20 + 413 − 4 = 429 entries.
            tableTypes(FeatureFlags.StringLookup.GetString(22124)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22176)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22236)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22304)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22364)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22432)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22476)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22528)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22564)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22608)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22656)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22712)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22752)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22800)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22840)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22884)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22938)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22960)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(22990)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23034)) = TableType._Time
            ' Removing a line here stops that name from being set only if no conditional step
            ' above writes the same name. Otherwise the name can still end up as _Time on calls
            ' where the matching test passes.
            tableTypes(FeatureFlags.StringLookup.GetString(23086)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23116)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23154)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23174)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23202)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23256)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23320)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23388)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23448)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23464)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23488)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23514)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23548)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23570)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23600)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23656)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23720)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23758)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23790)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23828)) = TableType._Time
            ' Which names this block writes is the same on every call where the flag is on.
            ' Between calls, only the input's own keys and the set of passing conditional steps
            ' vary. Two calls with equal inputs therefore give equal results, as long as GetString
            ' returns the same strings each time.
            tableTypes(FeatureFlags.StringLookup.GetString(23874)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23902)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23938)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(23980)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24012)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24056)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24090)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24138)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24162)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24194)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24238)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24290)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24318)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24354)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24398)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24450)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24520)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24596)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24614)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24640)) = TableType._Time
            ' Each line is one Dictionary indexer set, an average O(1) hash operation. This block
            ' therefore costs about 413 hash writes per call, whether or not the names already
            ' exist.
            tableTypes(FeatureFlags.StringLookup.GetString(24676)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24696)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24732)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24776)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24806)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24844)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24886)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24920)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24952)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(24992)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25020)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25068)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25100)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25140)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25182)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25218)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25262)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25280)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25306)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25352)) = TableType._Time
            ' Every GetString index in this method is a distinct literal, and the indices rise
            ' from top to bottom. Nothing here computes or compares them, so distinct indices
            ' alone do not prove that the names they yield are distinct.
            tableTypes(FeatureFlags.StringLookup.GetString(25394)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25428)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25470)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25508)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25534)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25582)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25636)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25672)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25714)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25766)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25824)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25864)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25910)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(25966)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26038)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26100)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26146)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26192)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26246)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26282)) = TableType._Time
            ' After a normal return with the flag on, every name read by the unconditional lines
            ' is present with the value _Time. ContainsKey returns True and the indexer returns
            ' _Time for each of them, provided the caller uses the same string GetString yields.
            ' Code that runs later can rely on this.
            tableTypes(FeatureFlags.StringLookup.GetString(26326)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26348)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26394)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26424)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26446)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26492)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26532)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26580)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26608)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26634)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26672)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26720)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26754)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26776)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26806)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26852)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26916)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26938)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(26960)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27016)) = TableType._Time
            ' Every entry this block touches ends up as _Time. From the result alone, a caller
            ' cannot tell which names it supplied itself and which were added here. If that
            ' difference matters, the caller must record its own keys before calling.
            tableTypes(FeatureFlags.StringLookup.GetString(27034)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27060)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27092)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27132)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27164)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27204)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27238)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27258)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27302)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27330)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27366)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27394)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27430)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27484)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27514)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27558)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27582)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27620)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27654)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27688)) = TableType._Time
            ' To mark one more table as _Time on every call, a single line in this form is enough.
            ' No ContainsKey test is needed in front of it.
            tableTypes(FeatureFlags.StringLookup.GetString(27732)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27782)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27838)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27886)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27930)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(27984)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28016)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28064)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28112)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28158)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28200)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28266)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28340)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28390)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28410)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28428)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28454)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28488)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28524)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28562)) = TableType._Time
            ' The method has no return value and reports nothing about which keys it added.
            ' Comparing Count before and after the call is the only direct measure of how many new
            ' entries appeared.
            tableTypes(FeatureFlags.StringLookup.GetString(28596)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28634)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28672)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28696)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28728)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28746)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28776)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28814)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28840)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28900)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28948)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(28992)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29054)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29130)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29168)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29214)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29254)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29302)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29360)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29418)) = TableType._Time
            ' GetString itself may throw for an index. As with a Nothing name, earlier entries
            ' stay written, later ones are missing, and tableTypes is left partly filled for the
            ' caller to handle.
            tableTypes(FeatureFlags.StringLookup.GetString(29462)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29480)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29506)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29568)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29610)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29660)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29704)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29774)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29796)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29826)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29862)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29906)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(29954)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30008)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30026)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30044)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30088)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30130)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30156)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30188)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30228)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30248)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30280)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30320)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30348)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30380)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30420)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30456)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30500)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30520)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30552)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30592)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30620)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30676)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30728)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30788)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30840)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30906)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(30962)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31016)) = TableType._Time
            ' With the flag off, nothing in this block runs, so none of these names is added. Code
            ' that later reads one of them through the indexer then gets KeyNotFoundException,
            ' unless the caller added the name itself. TryGetValue or ContainsKey avoids that.
            tableTypes(FeatureFlags.StringLookup.GetString(31062)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31110)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31164)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31216)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31276)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31332)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31384)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31440)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31504)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31560)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31630)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31690)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31740)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31788)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31844)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31882)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31922)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31970)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(31992)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32046)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32108)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32150)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32168)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32194)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32212)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32238)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32276)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32298)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32332)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32374)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32404)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32458)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32490)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32530)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32572)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32622)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32670)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32700)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32738)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32768)) = TableType._Time
            ' Running this block twice on the same dictionary leaves it as after one run, because
            ' it writes a fixed set of names with one fixed value. Any change on a repeat call
            ' comes only from the conditional steps above.
            tableTypes(FeatureFlags.StringLookup.GetString(32800)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32842)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32894)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32954)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(32996)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33046)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33066)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33094)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33138)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33190)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33228)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33266)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33284)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33328)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33370)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33396)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33432)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33476)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33498)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33552)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33604)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33650)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33682)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33712)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33746)) = TableType._Time
            tableTypes(FeatureFlags.StringLookup.GetString(33772)) = TableType._Time
            ' By the time execution reaches these last writes, every conditional step has already
            ' run. Nothing from here on can make a test above pass or fail on this call.
            tableTypes(FeatureFlags.StringLookup.GetString(33806)) = TableType._Time
            ' This is the last write. If any lookup in this method yields Nothing, Dictionary
            ' throws ArgumentNullException at that ContainsKey or indexer. The method has no
            ' rollback, so writes made before that point stay in place and writes after it never
            ' happen. Dictionary is not built for concurrent writers, so no other thread should
            ' change tableTypes while this method runs.
            tableTypes(FeatureFlags.StringLookup.GetString(33848)) = TableType._Time
         End If
      End Sub

   End Class

End Namespace
