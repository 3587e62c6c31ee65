' Wraps a ModuleConfiguration so that import code can read and change geometry import options as
' typed values. The constructor reads every option once into private fields, and afterwards the
' getters return those fields without consulting the configuration again. Each setter changes its
' field and, only when the value actually changes, adds or removes the matching key so the
' configuration stays in step with the field. Options without a setter, such as the skip lists and
' the offsets, keep whatever the constructor read.
Imports Belritro.simplebim.Developer.Core


Namespace Belritro.GeometryServices


    ''' <summary>
    ''' An instance is tied to the one configuration passed in, which its setters mutate; two
    ''' instances over the same configuration would each keep their own cached flags.
    ''' </summary>
    Friend Class GeometryImportOptions



        ''' <summary>
        ''' Kept so the setters can write changes back; the getters read only the cached fields
        ''' below.
        ''' </summary>
        Private configuration As ModuleConfiguration
        Private withencoding As Boolean
        Private withloadnormals As Boolean
        Private noAnnotations As Boolean
        Private nogeometry As Boolean
        Private use_importer As Boolean
        Private referencedBy As Boolean
        Private additionalentity As Boolean
        Private skipopeningsGeometry As Boolean
        Private keeptype As Boolean
        Private withdecimation As Boolean
        Private importadditional_geometry As Boolean
        ''' <summary>
        ''' Filled by the constructor through TryGetIntegerValue and by SetGeometryOffset;
        ''' hasReinforcementCircleSegments records whether the constructor's lookup succeeded.
        ''' </summary>
        Private reinforcementarcsegments As Integer
        Private sheenthemajic As Boolean
        Private hasReinforcementCircleSegments As Boolean
        Private skipopeningsProperties As Boolean
        Private allentitiesnoclip As List(Of String)
        Private allentitiesnoclassification As List(Of String)
        ''' <summary>
        ''' Always three elements, created in the constructor before any parsing, so
        ''' HasGeometryOffsets can index 0 to 2 without checks.
        ''' </summary>
        Private GeometryOffsets As Double()


        ' create configuration properties for base settings
        Friend Const OptionEncoding As String = "ENCODING"
        ''' <summary>
        ''' Key names looked up in the configuration; OptionShiftJis is instead the value that
        ''' SetEncoding stores under ENCODING.
        ''' </summary>
        Friend Const OptionLoadNormals As String = "LOADNORMALS"
        Friend Const OptionSkipAnnotations As String = "SKIPANNOTATIONS"
        Friend Const OptionNoGeometry As String = "NOGEOMETRY"
        Friend Const OptionDecimate As String = "DECIMATE"
        Friend Const OptionAdditionalGeometry As String = "ADDITIONALGEOMETRY"
        Friend Const OptionImportFaces As String = "IMPORTFACES"
        Friend Const OptionReferencedBy As String = "REFERENCED_BY"
        Friend Const OptionP21LineNumbers As String = "P21LINENUMBERS"
        Friend Const OptionReadTypeObjects As String = "READTYPEOBJECTS"
        Friend Const OptionSkipOpeningGeometry As String = "SKIPOPENINGGEOMETRY"
        Friend Const OptionSkipOpeningProperties As String = "SKIPOPENINGPROPERTIES"
        Friend Const OptionReinforcementCircleSegments As String = "REINFORCEMENTCIRCLESEGMENTS"
        Friend Const OptionDefinesByProperties As String = "DEFINESBYPROPERTIES"
        Friend Const OptionSkipSpaceBoundaryGeometry As String = "SKIPSPACEBOUNDARYGEOMETRY"
        Friend Const OptionEntitySkipList As String = "ENTITYSKIPLIST"
        Friend Const OptionEntityClassificationSkipList As String = "ENTITYCLASSIFICATIONSKIPLIST"
        Friend Const OptionGeometryOffsets As String = "GEOMETRYOFFSETS"
        Friend Const OptionShiftJis As String = "SHIFTJIS"
        Friend Const OptionIfcInverseOnly As String = "IFC_INVERSE_ONLY"
        Friend Const OptionOriginal As String = "ORIGINAL"
        Friend Const OptionBoth As String = "BOTH"

        ''' <summary>
        ''' Reads each option from the module configuration: a flag is on when its key is present.
        ''' Without GEOMETRYOFFSETS the offsets are (0, 0, 0).
        ''' </summary>
        Friend Sub New(configuration As ModuleConfiguration)
            ' Stored first because the setters later add and remove keys on this same object.
            Me.configuration = configuration
            withencoding = configuration.Contains(OptionEncoding)
            withloadnormals = configuration.Contains(OptionLoadNormals)
            noAnnotations = configuration.Contains(OptionSkipAnnotations)
            nogeometry = configuration.Contains(OptionNoGeometry)
            withdecimation = configuration.Contains(OptionDecimate)
            importadditional_geometry = configuration.Contains(OptionAdditionalGeometry)
            skipopeningsProperties = configuration.Contains(OptionSkipOpeningProperties)
            use_importer = configuration.Contains(OptionImportFaces)
            referencedBy = configuration.Contains(OptionReferencedBy)
            additionalentity = configuration.Contains(OptionP21LineNumbers)
            keeptype = configuration.Contains(OptionReadTypeObjects)
            skipopeningsGeometry = configuration.Contains(OptionSkipOpeningGeometry)
            sheenthemajic = configuration.Contains(OptionDefinesByProperties)
            ' The Boolean result says whether the key yielded an integer, while the count itself
            ' lands in reinforcementarcsegments.
            hasReinforcementCircleSegments = configuration.TryGetIntegerValue(OptionReinforcementCircleSegments, reinforcementarcsegments)
            ' A missing key is replaced by an empty list, so callers of the list getters get an
            ' empty list rather than Nothing in that case.
            If Not configuration.TryGetStringListValue(OptionEntitySkipList, allentitiesnoclip) Then allentitiesnoclip = New List(Of String)
            If Not configuration.TryGetStringListValue(OptionEntityClassificationSkipList, allentitiesnoclassification) Then allentitiesnoclassification = New List(Of String)
            ' Double(2) declares upper bound 2, so three zeroed elements exist even when no
            ' offsets are configured.
            GeometryOffsets = New Double(2) {}
            Dim offsets As List(Of String) = Nothing
            If configuration.TryGetStringListValue(OptionGeometryOffsets, offsets) Then
                ' The bound is Min(2, Count - 1): an empty list gives -1 and the loop is skipped,
                ' and entries past the third are ignored; with {"1.5", "2"} only the first two
                ' elements are set and the third stays 0.
                For i As Integer = 0 To System.Math.Min(2, offsets.Count - 1)
                    ' Parsed with the invariant culture, so a dot is the decimal separator
                    ' whatever the machine locale; an unparsable entry leaves that element 0
                    ' because TryParse writes 0 on failure, e.g. {"1.5", "x", "3"} gives (1.5, 0,
                    ' 3).
                    Double.TryParse(offsets(i), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, GeometryOffsets(i))
                Next
            End If
        End Sub


        Friend Function GetEncoding() As Boolean
            Return withencoding
        End Function

        ''' <summary>
        ''' Turning the option on stores ENCODING with the value SHIFTJIS; the constructor tests
        ''' only whether the key exists, so any stored value counts as on.
        ''' </summary>
        Friend Sub SetEncoding(value As Boolean)
            ' This guard means the configuration is touched only on a real change, so repeated
            ' calls with the same value leave it as it is.
            If Not value = withencoding Then
                withencoding = value
                If withencoding Then
                    configuration.Add(OptionEncoding, OptionShiftJis)
                Else
                    configuration.Remove(OptionEncoding)
                End If
            End If
        End Sub


        Friend Function GetLoadNormals() As Boolean
            Return withloadnormals
        End Function

        ''' <summary>
        ''' Same pattern as SetEncoding, but the key is added without a value since only its
        ''' presence is read back.
        ''' </summary>
        Friend Sub SetLoadNormals(value As Boolean)
            If Not value = withloadnormals Then
                withloadnormals = value
                If withloadnormals Then
                    configuration.Add(OptionLoadNormals)
                Else
                    configuration.Remove(OptionLoadNormals)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns 6 when normals are loaded and 3 otherwise; it follows the cached flag, so a
        ''' SetLoadNormals call changes the result at once.
        ''' </summary>
        Friend Function GetGeometryCodeForLoadNormals() As Integer
            If withloadnormals Then
                Return 6
            End If
            Return 3
        End Function


        Friend Function GetSkipAnnotations() As Boolean
            Return noAnnotations
        End Function

        Friend Sub SetSkipAnnotations(value As Boolean)
            If Not value = noAnnotations Then
                noAnnotations = value
                If noAnnotations Then
                    configuration.Add(OptionSkipAnnotations)
                Else
                    configuration.Remove(OptionSkipAnnotations)
                End If
            End If
        End Sub


        Friend Function GetNoGeometry() As Boolean
            Return nogeometry
        End Function

        Friend Sub SetNoGeometry(value As Boolean)
            If Not value = nogeometry Then
                nogeometry = value
                If nogeometry Then
                    configuration.Add(OptionNoGeometry)
                Else
                    configuration.Remove(OptionNoGeometry)
                End If
            End If
        End Sub


        Friend Function GetDecimate() As Boolean
            Return withdecimation
        End Function

        Friend Sub SetDecimate(value As Boolean)
            If Not value = withdecimation Then
                withdecimation = value
                If withdecimation Then
                    configuration.Add(OptionDecimate)
                Else
                    configuration.Remove(OptionDecimate)
                End If
            End If
        End Sub


        Friend Function GetAdditionalGeometry() As Boolean
            Return importadditional_geometry
        End Function

        Friend Sub SetAdditionalGeometry(value As Boolean)
            If Not value = importadditional_geometry Then
                importadditional_geometry = value
                If importadditional_geometry Then
                    configuration.Add(OptionAdditionalGeometry)
                Else
                    configuration.Remove(OptionAdditionalGeometry)
                End If
            End If
        End Sub


        Friend Function GetSkipOpeningProperties() As Boolean
            Return skipopeningsProperties
        End Function

        Friend Sub SetSkipOpeningProperties(value As Boolean)
            If Not value = skipopeningsProperties Then
                skipopeningsProperties = value
                If skipopeningsProperties Then
                    configuration.Add(OptionSkipOpeningProperties)
                Else
                    configuration.Remove(OptionSkipOpeningProperties)
                End If
            End If
        End Sub


        Friend Function GetImportFaces() As Boolean
            Return use_importer
        End Function

        ''' <summary>
        ''' As with the other flags, turning the option off removes the key entirely rather than
        ''' storing a false value.
        ''' </summary>
        Friend Sub SetImportFaces(value As Boolean)
            If Not value = use_importer Then
                use_importer = value
                If use_importer Then
                    configuration.Add(OptionImportFaces)
                Else
                    configuration.Remove(OptionImportFaces)
                End If
            End If
        End Sub


        Friend Function GetReferencedBy() As Boolean
            Return referencedBy
        End Function

        Friend Sub SetReferencedBy(value As Boolean)
            If Not value = referencedBy Then
                referencedBy = value
                If referencedBy Then
                    configuration.Add(OptionReferencedBy)
                Else
                    configuration.Remove(OptionReferencedBy)
                End If
            End If
        End Sub


        Friend Function GetP21LineNumbers() As Boolean
            Return additionalentity
        End Function

        Friend Sub SetP21LineNumbers(value As Boolean)
            If Not value = additionalentity Then
                additionalentity = value
                If additionalentity Then
                    configuration.Add(OptionP21LineNumbers)
                Else
                    configuration.Remove(OptionP21LineNumbers)
                End If
            End If
        End Sub


        Friend Function GetReadTypeObjects() As Boolean
            Return keeptype
        End Function

        Friend Sub SetReadTypeObjects(value As Boolean)
            If Not value = keeptype Then
                keeptype = value
                If keeptype Then
                    configuration.Add(OptionReadTypeObjects)
                Else
                    configuration.Remove(OptionReadTypeObjects)
                End If
            End If
        End Sub


        Friend Function GetSkipOpeningGeometry() As Boolean
            Return skipopeningsGeometry
        End Function

        Friend Sub SetSkipOpeningGeometry(value As Boolean)
            If Not value = skipopeningsGeometry Then
                skipopeningsGeometry = value
                If skipopeningsGeometry Then
                    configuration.Add(OptionSkipOpeningGeometry)
                Else
                    configuration.Remove(OptionSkipOpeningGeometry)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Returns the reinforcement circle segment count as read by the constructor or last set,
        ''' not a value from the offsets array.
        ''' </summary>
        Friend Function GetGeometryOffset() As Integer
            Return reinforcementarcsegments
        End Function

        ''' <summary>
        ''' When the value changes, this always writes REINFORCEMENTCIRCLESEGMENTS as the integer's
        ''' text and never removes the key; setting 0 while the field is already 0 writes nothing.
        ''' </summary>
        Friend Sub SetGeometryOffset(value As Integer)
            If Not value = reinforcementarcsegments Then
                reinforcementarcsegments = value
                configuration.Add(OptionReinforcementCircleSegments, reinforcementarcsegments.ToString)
            End If
        End Sub


        ''' <summary>
        ''' No setter exists, so this flag reflects DEFINESBYPROPERTIES as read by the constructor.
        ''' </summary>
        Friend Function GetDefinesByProperties() As Boolean
            Return sheenthemajic
        End Function

        ''' <summary>
        ''' Reports whether REINFORCEMENTCIRCLESEGMENTS was present as an integer at construction,
        ''' not the count itself, which GetGeometryOffset returns.
        ''' </summary>
        Friend Function GetReinforcementCircleSegments() As Boolean
            Return hasReinforcementCircleSegments
        End Function

        ''' <summary>
        ''' Returns the cached list itself, so additions made by a caller are seen by later callers
        ''' but are not written to the configuration.
        ''' </summary>
        Friend Function GetEntitySkipList() As List(Of String)
            Return allentitiesnoclip
        End Function

        Friend Function GetEntityClassificationSkipList() As List(Of String)
            Return allentitiesnoclassification
        End Function


        ''' <summary>
        ''' True when any of the three offsets differs from zero; (0, 0, 0.5) gives True, while (0,
        ''' 0, 0), the result without GEOMETRYOFFSETS or with only unparsable entries, gives False.
        ''' </summary>
        Friend Function HasGeometryOffsets() As Boolean

            If Not GeometryOffsets(0) = 0.0 OrElse Not GeometryOffsets(1) = 0.0 OrElse Not GeometryOffsets(2) = 0.0 Then

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Returns the array itself, always of length 3, so a caller's writes into it change what
        ''' HasGeometryOffsets reports.
        ''' </summary>
        Friend Function GetGeometryOffsets() As Double()
            Return GeometryOffsets
        End Function


    End Class


End Namespace
