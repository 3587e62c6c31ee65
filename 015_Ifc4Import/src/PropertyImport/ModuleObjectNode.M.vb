Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace PropertyImport
    Partial Friend Class CellHelpers

        ''' <summary>
        ''' Marks a fixed set of table names as TableType.Hidden in the caller's dictionary,
        ''' changing it in place. It never removes an entry, never sets any other TableType, and
        ''' leaves keys outside the set as they are. Running it again gives the same result, because
        ''' every write stores Hidden.
        ''' </summary>
        Friend Shared Sub SetDefaultTableTypes(tableTypes As Dictionary(Of String, TableType))
            ' This first group of 30 names only updates entries that already exist. A name the
            ' caller did not list stays absent rather than being added as Hidden. Keep any name
            ' that must not appear unasked inside this ContainsKey pattern.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(12726)) Then
                ' Assigning through the indexer replaces the existing value, whatever TableType it
                ' held. A type the caller set for this name before the call is overwritten with
                ' Hidden.
                tableTypes(ResourceStrings.StringTable.GetString(12726)) = TableType.Hidden
            End If
            ' The index is passed to GetString twice here, once for the ContainsKey test and once
            ' for the indexer write. The write hits the tested key only when both calls return
            ' strings that the dictionary's comparer treats as equal. So the lookup for a given
            ' index has to give the same text every time it is called within one run.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(12772)) Then
                tableTypes(ResourceStrings.StringTable.GetString(12772)) = TableType.Hidden
            End If
            ' The tests use the comparer the caller built the dictionary with, not a fixed one.
            ' With a case-insensitive comparer, a caller key that differs from the looked-up name
            ' only in letter case counts as present. That entry keeps the caller's spelling of the
            ' key, and only its value changes to Hidden.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(12818)) Then
                tableTypes(ResourceStrings.StringTable.GetString(12818)) = TableType.Hidden
            End If
            ' For example, suppose the caller's dictionary holds the names for 12772 and 12846
            ' plus one unrelated key K. After the guarded writes up to here, those two names are
            ' Hidden and K is untouched. The names for 12818 and 12892 stay absent, because their
            ' tests fail and nothing is written for them.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(12846)) Then
                tableTypes(ResourceStrings.StringTable.GetString(12846)) = TableType.Hidden
            End If
            ' A guarded write never adds an entry, so the whole guarded group leaves Count exactly
            ' as the caller passed it. Only the unguarded group further down can make the
            ' dictionary larger.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(12892)) Then
                tableTypes(ResourceStrings.StringTable.GetString(12892)) = TableType.Hidden
            End If
            ' tableTypes must not be Nothing, or the first ContainsKey raises a
            ' NullReferenceException before any entry changes. Each GetString result must also be
            ' a string and not Nothing, because Dictionary rejects a Nothing key with
            ' ArgumentNullException in both ContainsKey and the indexer.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(12952)) Then
                tableTypes(ResourceStrings.StringTable.GetString(12952)) = TableType.Hidden
            End If
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(12998)) Then
                tableTypes(ResourceStrings.StringTable.GetString(12998)) = TableType.Hidden
            End If
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13056)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13056)) = TableType.Hidden
            End If
            ' Nothing is undone when an exception stops the method partway. Entries written before
            ' the failing call stay Hidden and later ones are not touched, so the caller may see a
            ' partly updated dictionary. Calling the method again once the cause is gone finishes
            ' the job, because every write stores the same value.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13100)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13100)) = TableType.Hidden
            End If
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13144)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13144)) = TableType.Hidden
            End If
            ' Within the guarded group, the order of the blocks does not affect the result. Each
            ' test reads only the caller's original entry for its own name, and each write touches
            ' only that name. Reordering these blocks therefore gives the same final dictionary.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13186)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13186)) = TableType.Hidden
            End If
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13244)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13244)) = TableType.Hidden
            End If
            ' The guarded group runs before any unguarded write, so every ContainsKey here sees
            ' only the caller's own entries. If these blocks were moved below the unguarded
            ' writes, a guarded name that also comes back from an unguarded index would test true.
            ' It would then be kept as Hidden even though the caller never listed it.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13286)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13286)) = TableType.Hidden
            End If
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13330)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13330)) = TableType.Hidden
            End If
            ' To make a guarded name unconditional, remove its If wrapper and keep the assignment.
            ' To make an unconditional name conditional, wrap its assignment in the same
            ' ContainsKey test. Either change alters which keys callers find after the call, so
            ' callers that enumerate or index the result need checking.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13378)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13378)) = TableType.Hidden
            End If
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13422)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13422)) = TableType.Hidden
            End If
            ' A caller that wants its own TableType for one of these names has to apply it after
            ' this method returns. Any value it sets beforehand for a present name is replaced
            ' here, and the method has no parameter for skipping a name.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13462)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13462)) = TableType.Hidden
            End If
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13480)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13480)) = TableType.Hidden
            End If
            ' The method returns nothing, and its only effect is on the Dictionary instance the
            ' caller passed. Dictionary is a reference type, so the ByVal parameter still refers
            ' to the caller's object. Every change made here is visible through the caller's own
            ' variable.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13512)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13512)) = TableType.Hidden
            End If
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13558)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13558)) = TableType.Hidden
            End If
            ' The result depends only on the caller's keys, the dictionary's comparer and the
            ' strings GetString returns. The method keeps no state of its own between calls. Two
            ' calls on dictionaries with the same keys and comparer leave the same set of names
            ' Hidden.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13604)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13604)) = TableType.Hidden
            End If
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13652)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13652)) = TableType.Hidden
            End If
            ' Entries whose keys are not among these names keep their value, whatever TableType it
            ' is, including ones already Hidden. The method has no step that resets, removes or
            ' scans the caller's other keys.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13684)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13684)) = TableType.Hidden
            End If
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13728)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13728)) = TableType.Hidden
            End If
            ' Two different indices may return the same string. The dictionary then holds a single
            ' entry for both. The second block finds it present and writes Hidden again, which
            ' changes nothing further.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13768)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13768)) = TableType.Hidden
            End If
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13798)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13798)) = TableType.Hidden
            End If
            ' Dictionary is not built for concurrent writes, so no other thread may read or change
            ' tableTypes while this method runs. The guarded test and the write on each name are
            ' two separate calls, and another writer could act between them.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13832)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13832)) = TableType.Hidden
            End If
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13894)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13894)) = TableType.Hidden
            End If
            ' Take an empty dictionary as an example. Every ContainsKey in this group returns
            ' False, no guarded write happens, and the dictionary is still empty when the
            ' unguarded writes start. The final content is then exactly the distinct names the
            ' unguarded group yields, each with Hidden.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(13962)) Then
                tableTypes(ResourceStrings.StringTable.GetString(13962)) = TableType.Hidden
            End If
            ' This is the last guarded name. Everything after this block is written without a
            ' ContainsKey check.
            If tableTypes.ContainsKey(ResourceStrings.StringTable.GetString(14030)) Then
                ' The test just above has already confirmed the key. So this indexer call takes
                ' the replace path of the setter and cannot grow the dictionary in a
                ' single-threaded run.
                tableTypes(ResourceStrings.StringTable.GetString(14030)) = TableType.Hidden
            End If
            ' From here on, every name is written through the indexer with no guard. The
            ' Dictionary setter adds the key when it is missing and replaces the value when it is
            ' present. So all of these names end up in the dictionary as Hidden, whether or not
            ' the caller listed them.
            tableTypes(ResourceStrings.StringTable.GetString(14076)) = TableType.Hidden
            ' No line in the unguarded group reads the dictionary, so no write depends on an
            ' earlier one. The order of these lines only decides where processing stops if one
            ' lookup throws. After a complete run, the final dictionary is the same for any order.
            tableTypes(ResourceStrings.StringTable.GetString(14112)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14132)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14160)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14186)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14220)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14252)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14290)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14336)) = TableType.Hidden
            ' Suppose, for illustration, that this group yielded only 4 distinct names and the
            ' caller passed 10 entries, 1 of which is among those 4. The 3 missing names are added
            ' and the present one is replaced. Count becomes 10 + 4 − 1 = 13 after the call.
            tableTypes(ResourceStrings.StringTable.GetString(14376)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14426)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14484)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14504)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14532)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14562)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14596)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14622)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14682)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14738)) = TableType.Hidden
            ' A name from this group that the caller had listed under another TableType ends up
            ' Hidden, just like a name that was added. From the result alone, the caller cannot
            ' tell whether an entry was added or replaced here.
            tableTypes(ResourceStrings.StringTable.GetString(14804)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14824)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14886)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14936)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(14994)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15012)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15054)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15080)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15112)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15134)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15164)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15190)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15238)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15294)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15344)) = TableType.Hidden
            ' Adding a key while other code is enumerating the dictionary invalidates that
            ' enumerator, and its next MoveNext throws InvalidOperationException. This method must
            ' not be called from inside a loop over tableTypes or over its Keys or Values.
            tableTypes(ResourceStrings.StringTable.GetString(15402)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15440)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15478)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15500)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15530)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15572)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15620)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15676)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15724)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15780)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15814)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15856)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15890)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15932)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(15982)) = TableType.Hidden
            ' If one of these names is also among the guarded names, this unguarded write decides
            ' the outcome. The name is present and Hidden after the call even when the caller did
            ' not list it, and its guard above then makes no difference.
            tableTypes(ResourceStrings.StringTable.GetString(16006)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16038)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16062)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16094)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16148)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16190)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16224)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16266)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16304)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16360)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16378)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16404)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16426)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16472)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16502)) = TableType.Hidden
            ' Adding entries can make the dictionary enlarge its internal storage during one call.
            ' That affects only memory use and time, not which keys end up Hidden.
            tableTypes(ResourceStrings.StringTable.GetString(16558)) = TableType.Hidden
            ' This index lies outside the ascending run around it. It is written unconditionally
            ' like its neighbours. If it returns the same string as another entry, the second
            ' write only stores Hidden again and adds nothing.
            tableTypes(ResourceStrings.StringTable.GetString(9064)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16622)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16678)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16726)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16756)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16794)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16822)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16858)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(16926)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17002)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17068)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17142)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17206)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17278)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17328)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17358)) = TableType.Hidden
            ' Any TableType the caller stored for a name in this group is lost, because the method
            ' keeps no copy of prior values. Code that needs the earlier type must read and save
            ' it before calling.
            tableTypes(ResourceStrings.StringTable.GetString(17396)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17444)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17512)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17542)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17580)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17614)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17656)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17682)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17716)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17744)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17770)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17804)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17838)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17880)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17912)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17952)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(17974)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18004)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18048)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18092)) = TableType.Hidden
            ' Each line costs one GetString lookup plus one hash lookup and an insert or replace.
            ' The total work grows with the number of lines in the method. It does not depend on
            ' how many entries the caller passed, apart from the usual hashing cost.
            tableTypes(ResourceStrings.StringTable.GetString(18144)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18206)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18276)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18324)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18386)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18434)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18490)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18546)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18588)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18634)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18682)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18726)) = TableType.Hidden
            ' These two indices also lie outside the surrounding run. A repeat of a name already
            ' written is harmless here, because the value stored is always the same.
            tableTypes(ResourceStrings.StringTable.GetString(9830)) = TableType.Hidden
            ' A name added here gets TableType.Hidden as its only value. The method never writes
            ' any other member of TableType, so no entry it touches ends with a different type.
            tableTypes(ResourceStrings.StringTable.GetString(9782)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18744)) = TableType.Hidden
            ' Adding a new name to the default set means choosing a group. Put it among the
            ' guarded blocks to hide it only when the caller lists it, or add an unguarded line
            ' here to make it always present. A name placed in both groups behaves as unguarded.
            tableTypes(ResourceStrings.StringTable.GetString(12290)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(12426)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18786)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18818)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18858)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18890)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18930)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(18964)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19006)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19050)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19102)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19162)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19230)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19290)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19358)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19402)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19454)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19490)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19534)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19582)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19638)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19678)) = TableType.Hidden
            ' The final state of this key does not depend on its position inside this group. Only
            ' a failing lookup earlier in the method could stop this line from running. In that
            ' case the name would stay as the caller passed it.
            tableTypes(ResourceStrings.StringTable.GetString(9354)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19726)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19770)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19824)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19846)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19876)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19920)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(19972)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20002)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20040)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20060)) = TableType.Hidden
            ' Suppose every one of these names is already Hidden in the caller's dictionary. The
            ' unguarded writes still run and store Hidden again, while Count and all values stay
            ' as they were. Such a call has no visible effect.
            tableTypes(ResourceStrings.StringTable.GetString(20088)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20142)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20206)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20274)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20334)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20350)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20374)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20400)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20434)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20456)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20486)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20542)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20606)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20644)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20676)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20714)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20760)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20788)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20824)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20866)) = TableType.Hidden
            ' After a complete run, ContainsKey returns True for each name this group yields. Code
            ' reading the result can therefore index these names directly without a
            ' KeyNotFoundException. The guarded names give no such assurance.
            tableTypes(ResourceStrings.StringTable.GetString(20898)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20942)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(20976)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21024)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21048)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21080)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21124)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21176)) = TableType.Hidden
            ' Another out-of-run index is written without a guard. Its name is added as Hidden
            ' even if the caller never listed it.
            tableTypes(ResourceStrings.StringTable.GetString(12660)) = TableType.Hidden
            ' For example, the caller passes a dictionary holding only the name for 12726, under
            ' some other TableType. Afterwards that name is Hidden. The name for 12772 is still
            ' absent because its guard fails, and the names for 14076 and 21204 have been added as
            ' Hidden.
            tableTypes(ResourceStrings.StringTable.GetString(21204)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21248)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21300)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21370)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21446)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21464)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21490)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21526)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21546)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21582)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21626)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21656)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21694)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21736)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21770)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21802)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21842)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21870)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21918)) = TableType.Hidden
            ' Removing a line from this group makes its name absent after the call for callers
            ' that did not list it. For callers that did list it, the name keeps the caller's own
            ' type. Code that indexes the result by that name would then throw
            ' KeyNotFoundException for the first kind of caller.
            tableTypes(ResourceStrings.StringTable.GetString(21950)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(21990)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22032)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22068)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22112)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22130)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22156)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22202)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22244)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22278)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22320)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22358)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22384)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22432)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22486)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22522)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22564)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22616)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22674)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22714)) = TableType.Hidden
            ' No write here reads the dictionary first, so what the caller passed for these names
            ' makes no difference. Present or absent, and whatever its type, each name ends up as
            ' one Hidden entry.
            tableTypes(ResourceStrings.StringTable.GetString(22760)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22816)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22888)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22950)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(22996)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23042)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23096)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23132)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23176)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23198)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23244)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23274)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23296)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23342)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23382)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23430)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23458)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23484)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23522)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23570)) = TableType.Hidden
            ' A second run on the same dictionary takes the replace path on every line in this
            ' group, because the first run already added each name. The second run changes neither
            ' Count nor any value.
            tableTypes(ResourceStrings.StringTable.GetString(23604)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23626)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23656)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23702)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23766)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23788)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23810)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23866)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23884)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23910)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23942)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(23982)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24014)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24054)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24088)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24108)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24152)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24180)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24216)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24244)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24280)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24334)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24364)) = TableType.Hidden
            ' This out-of-run index follows the same unconditional rule as the rest of the group.
            tableTypes(ResourceStrings.StringTable.GetString(7490)) = TableType.Hidden
            ' The index values only choose strings. Nothing in this method compares or sorts them,
            ' so gaps between the indices and their order have no effect on what is stored.
            tableTypes(ResourceStrings.StringTable.GetString(24408)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24446)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24480)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24514)) = TableType.Hidden
            ' The indices from here to the next ascending run are out of sequence. Each one is
            ' still an unguarded write, so every name they return is present as Hidden after the
            ' call.
            tableTypes(ResourceStrings.StringTable.GetString(9204)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(9148)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24558)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(9104)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(9254)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(8954)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24606)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(9016)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(9308)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24654)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24696)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24762)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24836)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24886)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24906)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24924)) = TableType.Hidden
            ' This is another cluster of out-of-run indices, written unconditionally. Duplicate
            ' names among them do not change the final dictionary.
            tableTypes(ResourceStrings.StringTable.GetString(9542)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(9418)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(9478)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(9726)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(9598)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(9662)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24950)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(24974)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25006)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25024)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25054)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25092)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25118)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25178)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25226)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25270)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25332)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25408)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25446)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25492)) = TableType.Hidden
            ' When an index here is changed, the new one must yield the intended name exactly as
            ' the dictionary's comparer will match it. A name that differs in case or spacing
            ' under an ordinal comparer is added as a separate entry, and the intended key is left
            ' as it was.
            tableTypes(ResourceStrings.StringTable.GetString(25532)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25580)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25638)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25696)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25740)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25758)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25784)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25846)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25888)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25938)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(25982)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26052)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26074)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26104)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26140)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26184)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26232)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26286)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26304)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26322)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26366)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26408)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26434)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26466)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26506)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26526)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26558)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26598)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26626)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26658)) = TableType.Hidden
            ' The method does not check whether a name written here is one the rest of the program
            ' uses. An added name simply becomes one more Hidden entry, which callers see when
            ' they enumerate the dictionary.
            tableTypes(ResourceStrings.StringTable.GetString(26698)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26734)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26778)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26798)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26830)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26870)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26898)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(26954)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27006)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27066)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27118)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27184)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27240)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27294)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27340)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27388)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27442)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27494)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27554)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27610)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27662)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27718)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27782)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27838)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27908)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(27968)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28018)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28066)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28122)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28160)) = TableType.Hidden
            ' Callers that count or list entries after this call also see these unconditional
            ' names. A Count taken before the call no longer holds, so read it again after the
            ' method returns.
            tableTypes(ResourceStrings.StringTable.GetString(28200)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28248)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28270)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28324)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28386)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28428)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28446)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28472)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28490)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28516)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28554)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28576)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28610)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28652)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28682)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28736)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28768)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28808)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28850)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28900)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28948)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(28978)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29016)) = TableType.Hidden
            ' This out-of-run index is written like its neighbours, adding or replacing its entry
            ' with Hidden.
            tableTypes(ResourceStrings.StringTable.GetString(11412)) = TableType.Hidden
            ' No string is cached across calls, so every run repeats all the GetString lookups,
            ' one per unguarded line and two per guarded block. The cost of the method is paid in
            ' full each time a caller invokes it.
            tableTypes(ResourceStrings.StringTable.GetString(29046)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29088)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29140)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29200)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29242)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29292)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29312)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29340)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29384)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29436)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29474)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29512)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29530)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29574)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29616)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29642)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29678)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29722)) = TableType.Hidden
            ' This is the last cluster of out-of-run indices. Each write adds the name if it is
            ' missing.
            tableTypes(ResourceStrings.StringTable.GetString(9932)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(9880)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29744)) = TableType.Hidden
            ' Like every line in this group, this assignment needs no prior entry. The Dictionary
            ' setter inserts when the key is missing, so this line cannot raise
            ' KeyNotFoundException, unlike a read through the same indexer.
            tableTypes(ResourceStrings.StringTable.GetString(12504)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(12536)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29790)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29824)) = TableType.Hidden
            tableTypes(ResourceStrings.StringTable.GetString(29850)) = TableType.Hidden
            ' A new unconditional name can be inserted anywhere in this group, since order does
            ' not change the result. Keep it below the guarded group so that it cannot affect any
            ' ContainsKey test above.
            tableTypes(ResourceStrings.StringTable.GetString(29884)) = TableType.Hidden
            ' This is the final write. After this line, every name in the unconditional group is
            ' present and Hidden. Guarded names are Hidden only if the caller had listed them.
            tableTypes(ResourceStrings.StringTable.GetString(29926)) = TableType.Hidden
        End Sub

    End Class
End Namespace
