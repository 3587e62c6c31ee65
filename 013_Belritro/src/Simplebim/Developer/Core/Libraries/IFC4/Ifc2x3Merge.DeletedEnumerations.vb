' Builds and returns a fixed, read-only lookup from each of 39 string keys to an ordered,
' read-only list of string values, all written inline as literals. The shared Function fills a
' local Dictionary one key at a time, giving each key a fresh List, then wraps the whole
' dictionary in a ReadOnlyDictionary before returning it. Nothing is cached between calls: every
' call rebuilds the table from scratch, so callers that query it often may want to keep the
' result. Callers read entries by key; a missing key makes the indexer throw KeyNotFoundException,
' while TryGetValue returns False.
Imports System.Collections.ObjectModel

Namespace Simplebim.Developer.Core.Libraries.IFC4

    Partial Public Class Ifc2x3Merge

        ''' <summary>
        ''' NoInlining stops the JIT from folding this method into its callers, so it always runs as
        ''' its own call frame and shows up as such in stack traces and profiles; it does not change
        ''' the returned data.
        ''' </summary>
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Shared Function DeletedEnumerationAttributes() As ReadOnlyDictionary(Of String, ReadOnlyCollection(Of String))

            ' Working dictionary, local to this call; only the read-only wrapper built from it
            ' leaves the method, so no caller can add, remove or replace entries. Keys use the
            ' default string comparer, which is ordinal and case-sensitive.
            Dim dict As New Dictionary(Of String, ReadOnlyCollection(Of String))

            ' Type and Attributes are scratch variables reused for every entry; each block below
            ' assigns both and then adds exactly one pair.
            Dim Type As String
            Dim Attributes As List(Of String)

            Type = "String1259768"
            ' A New List is created for every key instead of clearing and refilling one list:
            ' AsReadOnly wraps the list itself rather than copying it, so reusing a single list
            ' would make every entry show the last values written.
            Attributes = New List(Of String) From {"String457334", "String457362"}
            ' Add throws ArgumentException if the key already exists, so any new entry needs a key
            ' not used elsewhere in this method; the 39 keys here are all distinct.
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1259876"
            Attributes = New List(Of String) From {"String433032", "String433048", "String433058", "String433078"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1259986"
            Attributes = New List(Of String) From {"String433310", "String433336", "String433366", "String433394", "String433426", "String433454"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1260238"
            ' Values may repeat across keys: String431220 and String431194 appear in this list and
            ' many others. Each list keeps its values in the order written, which is the order
            ' callers see when enumerating it.
            Attributes = New List(Of String) From {"String1260054", "String1260088", "String1260110", "String1260128", "String1260146", "String1260158", "String1260182", "String431220", "String1260202"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1260314"
            Attributes = New List(Of String) From {"String434218", "String434254", "String434236"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1260410"
            Attributes = New List(Of String) From {"String450364", "String450258"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1260704"
            Attributes = New List(Of String) From {"String1260536", "String431194", "String1260574", "String1260594", "String1260620", "String431220", "String1260640", "String1260678"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1260838"
            Attributes = New List(Of String) From {"String1260808", "String1260822"}
            dict.Add(Type, Attributes.AsReadOnly)

            ' Keys are not added in sorted order and none is needed, since lookups go by hash; a
            ' new entry can go anywhere before the Return.
            Type = "String906702"
            Attributes = New List(Of String) From {"String451802", "String451814"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1260966"
            Attributes = New List(Of String) From {"String1260934", "String1260950"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1261084"
            Attributes = New List(Of String) From {"String1261048", "String460322", "String460350", "String443176", "String443214", "String460218", "String460274", "String431220", "String443254", "String443280", "String431194"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1261210"
            Attributes = New List(Of String) From {"String431194", "String693570", "String693942", "String694302", "String431220"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1261382"
            Attributes = New List(Of String) From {"String1261300", "String1261322", "String431194", "String1261342", "String1261364", "String431220"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1261494"
            Attributes = New List(Of String) From {"String431220", "String1261468", "String1228586"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1261718"
            Attributes = New List(Of String) From {"String1261606", "String1261630", "String431194", "String440372", "String459518", "String1261660", "String1261692", "String431220"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1261922"
            Attributes = New List(Of String) From {"String455210", "String460626", "String431194", "String1261808", "String1261828", "String1261858", "String1261888", "String455254", "String1261906"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1262014"
            Attributes = New List(Of String) From {"String431194", "String793214", "String793504", "String793788", "String431220"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1262098"
            Attributes = New List(Of String) From {"String447322", "String447362", "String431220", "String431194", "String447394"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1262168"
            Attributes = New List(Of String) From {"String451624", "String451644", "String431194", "String451668", "String451700", "String451732", "String431220", "String451758", "String451784"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1262254"
            Attributes = New List(Of String) From {"String1262238", "String431194", "String458804", "String451290", "String459482", "String431220", "String459456"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1262344"
            Attributes = New List(Of String) From {"String431194", "String453100", "String453126", "String453172", "String431220", "String453218", "String453256", "String453294"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1262396"
            Attributes = New List(Of String) From {"String453670", "String431194", "String453690", "String453702", "String453714", "String453726", "String448838", "String431220", "String453746"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String967826"
            Attributes = New List(Of String) From {"String452742", "String452760", "String452778", "String452798", "String452812", "String452826", "String431220", "String440864"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1262516"
            Attributes = New List(Of String) From {"String1262464", "String1262490"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1262610"
            ' List length varies per key, from two values up to sixteen, so callers cannot assume
            ' a fixed size.
            Attributes = New List(Of String) From {"String454000", "String454032", "String454070", "String431220", "String454090", "String454116", "String454138", "String454160", "String454188", "String454216", "String454240", "String454260", "String454282", "String454312"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1262916"
            Attributes = New List(Of String) From {"String1262662", "String1262726", "String1262764", "String1262808", "String1262874"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1263278"
            Attributes = New List(Of String) From {"String1262994", "String1263024", "String431194", "String1263062", "String1263104", "String1263150", "String431220", "String1263190", "String1263234"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1263412"
            Attributes = New List(Of String) From {"String1263366", "String1263376", "String1263386", "String1263396", "String1263404", "String431194", "String431220"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1263488"
            Attributes = New List(Of String) From {"String445106", "String431220", "String453980"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1263894"
            Attributes = New List(Of String) From {"String1263570", "String1263610", "String431220", "String1263644", "String436372", "String1263678", "String431194", "String1263722", "String1263750", "String1263796", "String1263812", "String1263848", "String1263870"}
            dict.Add(Type, Attributes.AsReadOnly)

            ' Same values in the same order as the entry for String1261922, but built as a
            ' separate List, so the two entries do not share storage.
            Type = "String1264006"
            Attributes = New List(Of String) From {"String455210", "String460626", "String431194", "String1261808", "String1261828", "String1261858", "String1261888", "String455254", "String1261906"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1264166"
            Attributes = New List(Of String) From {"String1264112", "String431220", "String1264132", "String1264150"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1264274"
            Attributes = New List(Of String) From {"String456692", "String431220", "String456750", "String456798", "String456850", "String431194", "String456892", "String456920", "String456968", "String457022", "String457056", "String457096", "String457140", "String457176", "String457216", "String457256"}
            dict.Add(Type, Attributes.AsReadOnly)

            ' Same two values as the entry for String1259768; the keys differ, so both entries
            ' coexist.
            Type = "String983734"
            Attributes = New List(Of String) From {"String457334", "String457362"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String983914"
            Attributes = New List(Of String) From {"String457502", "String457528"}
            dict.Add(Type, Attributes.AsReadOnly)

            ' Repeats the two values of the previous key, again as its own list.
            Type = "String987662"
            Attributes = New List(Of String) From {"String457502", "String457528"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1264362"
            Attributes = New List(Of String) From {"String431194", "String1264328", "String1264344", "String453410", "String453502", "String431220"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1264468"
            Attributes = New List(Of String) From {"String460128", "String431220", "String431194", "String460076", "String460106"}
            dict.Add(Type, Attributes.AsReadOnly)

            Type = "String1264552"
            Attributes = New List(Of String) From {"String431194", "String462492", "String431220", "String462512", "String462528"}
            dict.Add(Type, Attributes.AsReadOnly)

            ' ReadOnlyDictionary wraps dict rather than copying it; because dict is not referenced
            ' after this line, the returned table cannot change. Enumeration order follows
            ' Dictionary, which does not promise insertion order, so callers should look entries
            ' up by key rather than rely on position.
            Return New ReadOnlyDictionary(Of String, ReadOnlyCollection(Of String))(dict)

        End Function

    End Class

End Namespace
