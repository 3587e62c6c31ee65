Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Protection

Namespace Simplebim.Developer.Core.Libraries.IFC2x3

    Partial Public Class Tables

#Region "Funkce: Pomocné funkce ke"
        ''' <summary>
        ''' Builds the set of attribute identity keys whose values must come from a fixed set of
        ''' choices. Only the presence of a key carries meaning; every value stored is True. A key
        ''' that is absent is simply not in the table, so check with ContainsKey or TryGetValue
        ''' rather than the indexer, which throws KeyNotFoundException for a missing key.
        ''' </summary>
        Public Shared Function GetEnumerationAttributeDictionary() As Dictionary(Of String, Boolean)
            ' No comparer is passed, so keys compare with the default String comparer, which is
            ' ordinal and case-sensitive. A lookup key must match exactly what
            ' GetAttributeIdentityKey returns, down to letter case.
            Dim D As New Dictionary(Of String, Boolean)
            ' Every entry builds its key the same way, from two StringTable indices passed in the
            ' same order. A lookup must build its key with the same call and the same argument
            ' order, or it will not find the entry.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(470), StringTable.GetString(311284)), True)
            ' The second index 311430 appears here and with many other first indices. Reusing one
            ' second string across entries is expected; only the combined key has to be unique.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25062), StringTable.GetString(311430)), True)
            ' Neither 534 nor 318254 appears anywhere else in this table, so this key shares no
            ' string with any other entry. A pair like this can be changed or dropped without
            ' affecting the rest. Editing an index that recurs, such as 311430, needs a check of
            ' every line that uses it.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(534), StringTable.GetString(318254)), True)
            ' Every stored value is True, so TryGetValue's output parameter is True exactly when
            ' the key was found. For a missing key it stays at its default, False. A caller can
            ' read either the return value or the output and get the same answer.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26054), StringTable.GetString(311430)), True)
            ' Each call repeats two StringTable lookups, one key build and one Add for every line
            ' here, so the cost grows with the length of the list. A caller that tests many
            ' attributes should keep one returned instance and query it, rather than calling this
            ' method once per test.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26884), StringTable.GetString(311430)), True)
            ' Dictionary.Add throws ArgumentException when the key is already present. If two
            ' lines produce the same key, for example two identical 311430 lines, the exception
            ' escapes on every call and no table is ever returned. A new line must therefore not
            ' repeat an existing pair.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25308), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25096), StringTable.GetString(311430)), True)
            ' The second index 311674 is used twice: here with first index 20280, and again near
            ' the end with 9350. Each of the two keys is looked up on its own, so a lookup of 9350
            ' with 311674 depends only on that later line.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(20280), StringTable.GetString(311674)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(698), StringTable.GetString(311954)), True)
            ' 6744 with 312852 is another standalone pair; 6744 has no entry with 311430 or any
            ' other second index.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(6744), StringTable.GetString(312852)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24654), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25366), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(6338), StringTable.GetString(313104)), True)
            ' 314088 pairs with 22100 here and with 9294 further down. Two first strings sharing
            ' one second string still give two separate keys, and both lines must stay for both
            ' lookups to succeed.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(22100), StringTable.GetString(314088)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24680), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26348), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26612), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26668), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25396), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25428), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24738), StringTable.GetString(311430)), True)
            ' 17788 with 185616 is a single pair; no other line uses either index, so this key
            ' stands alone.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(17788), StringTable.GetString(185616)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26524), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25454), StringTable.GetString(311430)), True)
            ' 1822 and 1898, on this line and the next, each take a second index found nowhere
            ' else in the list, 325176 and 315884.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(1822), StringTable.GetString(325176)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(1898), StringTable.GetString(315884)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(9914), StringTable.GetString(316084)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25124), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25490), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25528), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(2110), StringTable.GetString(316332)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21008), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(22172), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24768), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24802), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26100), StringTable.GetString(311430)), True)
            ' 316224 appears with 2480 here and with 3958 later. Both lines read the same index,
            ' so whatever string StringTable returns for 316224 goes into both key builds.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(2480), StringTable.GetString(316224)), True)
            ' This reuses 311284, the second index of the very first entry, which pairs it with
            ' 470. The two calls differ only in their first argument, 470 versus 20410. Add
            ' accepts both as long as the keys built from them differ.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(20410), StringTable.GetString(311284)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25238), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(23558), StringTable.GetString(318070)), True)
            ' The same first index appears on two lines with different second indices. One first
            ' string can pair with several second strings, and each pair needs its own entry.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(2706), StringTable.GetString(318526)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(2706), StringTable.GetString(316422)), True)
            ' 27798 has two entries, this one with 319048 and the next with 319104. The second
            ' index 319104 recurs with 27992 and 28394 further down, each time next to an entry
            ' for 268684, while 27798 has no 268684 line.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27798), StringTable.GetString(319048)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27798), StringTable.GetString(319104)), True)
            ' Here the two second indices, 268684 and 268714, each pair with several different
            ' first indices further down. These entries are independent of one another; removing
            ' one leaves the others in place.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24626), StringTable.GetString(268684)), True)
            ' 24626 is one of three first indices that take 268714; the others are 22294 and
            ' 27716. It also takes 268684, as does 27716, which adds the two near the end with
            ' 268714 first.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24626), StringTable.GetString(268714)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26404), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26710), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27362), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26924), StringTable.GetString(311430)), True)
            ' 22734 with 319222, and 27886 with 319404 a few lines below, are one-off pairs whose
            ' indices occur nowhere else in the list.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(22734), StringTable.GetString(319222)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26790), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25570), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26976), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25622), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26130), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27886), StringTable.GetString(319404)), True)
            ' This first index appears with 268822 and again with the widely shared 311430. Both
            ' pairs are needed, because a lookup with either pair only finds its own exact key.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(23070), StringTable.GetString(268822)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(23070), StringTable.GetString(311430)), True)
            ' 11088 with 319318 and 12960 with 319816 on the next line are also one-off pairs,
            ' with no index shared with any other entry.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(11088), StringTable.GetString(319318)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(12960), StringTable.GetString(319816)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25666), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25718), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26562), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27404), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27022), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25162), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26186), StringTable.GetString(311430)), True)
            ' 27944 takes 320668, which returns as the middle of the three entries for 28278. A
            ' lookup of 27944 with 334668 or 334918 finds nothing, because only 28278 carries
            ' those second indices.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27944), StringTable.GetString(320668)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(22248), StringTable.GetString(311430)), True)
            ' 27540 shares 268822 with 23070, whose pair of entries appears a little above. Unlike
            ' 23070, 27540 has no 311430 entry, so a lookup of 27540 with 311430 fails.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27540), StringTable.GetString(268822)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27086), StringTable.GetString(311430)), True)
            ' 17346 with 322048 and 21546 with 322560 below are single pairs, each index used once
            ' in this list.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(17346), StringTable.GetString(322048)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25756), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25800), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21546), StringTable.GetString(322560)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26444), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27126), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27152), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(3314), StringTable.GetString(323062)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(19068), StringTable.GetString(323332)), True)
            ' 3628 takes two adjacent second indices, 324276 and 324314, on this line and the
            ' next. The same pattern of one first index on two neighbouring lines follows for
            ' 4118, 21966, 29286, 30232, 14706 and 12570.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(3628), StringTable.GetString(324276)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(3628), StringTable.GetString(324314)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24842), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(13450), StringTable.GetString(325312)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(3924), StringTable.GetString(325382)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25838), StringTable.GetString(311430)), True)
            ' 3958 pairs with 316224, the same second index as 2480 earlier; 3958 itself appears
            ' only here.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(3958), StringTable.GetString(316224)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(13472), StringTable.GetString(325608)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(20874), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27194), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(4118), StringTable.GetString(326418)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(4118), StringTable.GetString(326432)), True)
            ' 27992 and 28394 carry exactly the same two second indices, 268684 and 319104, in the
            ' same order. Those four calls differ only in the first string. They yield four
            ' separate entries as long as the keys built for 27992 and 28394 differ.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27992), StringTable.GetString(268684)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27992), StringTable.GetString(319104)), True)
            ' These two entries use the same pair of second indices as other entries, but in the
            ' opposite order. Order within the list does not matter for lookups, because the
            ' Dictionary is keyed by value, not position.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(22294), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(22294), StringTable.GetString(268714)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26484), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26750), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24872), StringTable.GetString(311430)), True)
            ' 21792 with 327616, and 4928 with 312298 just after it, are single pairs; neither
            ' index of either line recurs.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21792), StringTable.GetString(327616)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(4928), StringTable.GetString(312298)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21198), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21232), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26222), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(23600), StringTable.GetString(328394)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26586), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(22332), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24900), StringTable.GetString(311430)), True)
            ' 328562 is shared by three first indices: 22356 here, and 22404 and 22440 further
            ' down. None of the three has another entry, so each is recognised only together with
            ' 328562.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(22356), StringTable.GetString(328562)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24932), StringTable.GetString(311430)), True)
            ' 5874 and 21966 both take 328918. 21966 also takes 329154, added just before its
            ' 328918 line, while 5874 has only this one entry.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(5874), StringTable.GetString(328918)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21966), StringTable.GetString(329154)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21966), StringTable.GetString(328918)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(11164), StringTable.GetString(329626)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(29286), StringTable.GetString(330456)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(29286), StringTable.GetString(330502)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(30150), StringTable.GetString(331936)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(30232), StringTable.GetString(332062)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(30232), StringTable.GetString(332116)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(16796), StringTable.GetString(332574)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(22404), StringTable.GetString(328562)), True)
            ' 14706 pairs with 332656 here and with 311206 on the next line. 311206 occurs nowhere
            ' else, so it is only ever matched with 14706.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(14706), StringTable.GetString(332656)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(14706), StringTable.GetString(311206)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27224), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(11586), StringTable.GetString(333150)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(11630), StringTable.GetString(333372)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25208), StringTable.GetString(311430)), True)
            ' 21326 with 333624 stands alone, as do 11586 with 333150 and 11630 with 333372 just
            ' above.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21326), StringTable.GetString(333624)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(28164), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(22422), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24970), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(28208), StringTable.GetString(334190)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(23702), StringTable.GetString(334330)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25886), StringTable.GetString(311430)), True)
            ' This first index carries three entries, with second indices 334668, 320668 and
            ' 334918. Removing one of them drops only that pair from the set.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(28278), StringTable.GetString(334668)), True)
            ' This is the second use of 320668; the first pairs it with 27944. The two uses lie
            ' far apart, so search for the index itself, not only for the first string, before
            ' changing it.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(28278), StringTable.GetString(320668)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(28278), StringTable.GetString(334918)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27638), StringTable.GetString(311430)), True)
            ' 9294 with 314088 matches the earlier 22100 entry, which uses the same second index.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(9294), StringTable.GetString(314088)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27274), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(22440), StringTable.GetString(328562)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(24996), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(9350), StringTable.GetString(311674)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21718), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(9780), StringTable.GetString(311430)), True)
            ' 335238 pairs with 9496 here and with 9550 a few lines down, and each of those first
            ' indices has only that one entry.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(9496), StringTable.GetString(335238)), True)
            ' This first index also carries three entries, one of them with the shared 311430. All
            ' three keys differ, so adding them raises no duplicate-key exception.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21574), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21574), StringTable.GetString(335376)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21574), StringTable.GetString(335400)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(9550), StringTable.GetString(335238)), True)
            ' 21622 takes 336762 alone; by contrast, 21574 just above carries three keys.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21622), StringTable.GetString(336762)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(9832), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(15632), StringTable.GetString(337312)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(30946), StringTable.GetString(337770)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(12232), StringTable.GetString(312936)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26272), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26858), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(22044), StringTable.GetString(311430)), True)
            ' 7528 with 338436 and, a few lines on, 21392 with 339372 and 18140 with 339682 are
            ' single pairs whose indices are used nowhere else.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(7528), StringTable.GetString(338436)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(12570), StringTable.GetString(322630)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(12570), StringTable.GetString(322670)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(21392), StringTable.GetString(339372)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25926), StringTable.GetString(311430)), True)
            ' 23460 takes only 268684. It is the one first index here that uses 268684 without
            ' either 268714 or 319104 alongside.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(23460), StringTable.GetString(268684)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27666), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(18140), StringTable.GetString(339682)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25966), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26004), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(26320), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27434), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(25036), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27318), StringTable.GetString(311430)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(28394), StringTable.GetString(268684)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(28394), StringTable.GetString(319104)), True)
            ' 27716 is the only first index besides 24626 that takes both 268684 and 268714. Here
            ' 268714 is added first and 268684 second, the reverse of 24626.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27716), StringTable.GetString(268714)), True)
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(27716), StringTable.GetString(268684)), True)
            ' This is the final Add. An exception from any earlier GetString,
            ' GetAttributeIdentityKey or Add call leaves the method before Return. A caller
            ' therefore receives either the whole table or an exception, never a partly filled
            ' Dictionary.
            D.Add(Identities.GetAttributeIdentityKey(StringTable.GetString(8252), StringTable.GetString(340564)), True)
            ' A new Dictionary is built and returned on every call. A caller that adds or removes
            ' keys changes only its own instance, and later calls still return the full list.
            ' Enumeration order is not part of the Dictionary contract, so callers should not
            ' depend on the order in which the entries were added.
            Return D
        End Function
#End Region

    End Class

End Namespace
