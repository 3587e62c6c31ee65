' Provides a process-wide singleton that holds units, progress, version and license state, plus
' shared helpers for console reporting, formatting, parsing and memory housekeeping. Instance
' state lives in one lazily built object reached through Create, which every instance-backed
' property calls first. Reporting is all shared: ReportToFile redirects Console output, group
' calls keep a depth counter, a name stack and an indent prefix in step, and each report raises
' EventLogItemAdded. AddLicense validates a code against this process before storing it, and the
' first stored license becomes the application license.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports Belritro.simplebim.Developer.Core.Licensing
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.Units
Public NotInheritable Class Application
    Implements IDisposable

    ''' <summary>
    ''' Single instance built by Create and cleared by Dispose; a later Create after Dispose builds
    ''' a fresh one.
    ''' </summary>
    Private Shared _app As Application

    Private _unitUtility As UnitUtility
    Private _progressManager As ProgressManager

    Private _version As Version

    Private _reportStreamWriter As StreamWriter

    Private _licenses As Dictionary(Of String, License)


    Private _applicationLicense As License
    ''' <summary>
    ''' Current group nesting depth; it changes only in StartReportGroup and EndReportGroup,
    ''' together with the name stack, so the two stay the same size.
    ''' </summary>
    Private Shared _reportingLevel As Integer

    Private Shared _reportIndent As String = String.Empty
    ''' <summary>
    ''' Cached indent for the current depth, rebuilt by UpdatePreffix on each group change rather
    ''' than on each message.
    ''' </summary>
    Private Shared _reportPreffix As String = String.Empty
    Private Shared _reportGroupNames As Stack(Of String) = New Stack(Of String)
    Private Shared _isReportingToFile As Boolean
    Private Shared _debugMessagesEnabled As Boolean

    ''' <summary>
    ''' Cache of whether the current culture accepted "1,1" as a number; empty until the first parse
    ''' and reset after a failed first attempt.
    ''' </summary>
    Private Shared _nullableBoolean As Boolean?

#Region "Constants"

    Public Const MaxAsciiCode As Integer = 127
    Public Const MaxCodepageCode As Integer = 255

#End Region

#Region "Events"

    Public Shared Event EventLogItemAdded As EventLogItemAddedEventHandler

#End Region

    <DllImport("kernel32")>
    Public Shared Function SetProcessWorkingSetSize(handle As IntPtr, minSize As Integer, maxSize As Integer) As Integer
    End Function

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The first call builds the instance with its unit utility and empty license table and turns
    ''' debug messages off; later calls return the same object without touching the flag.
    ''' </summary>
    Public Shared Function Create() As Application
        If _app Is Nothing Then
            _app = New Application
            _app._unitUtility = New UnitUtility
            _app._licenses = New Dictionary(Of String, License)

            _debugMessagesEnabled = False
        End If

        Return _app
    End Function

    Public Shared ReadOnly Property UnitUtility As UnitUtility
        Get
            Dim app = Create()

            Return app._unitUtility
        End Get
    End Property

    Public Shared ReadOnly Property Name As String
        Get
            Dim app = Create()

            If app._applicationLicense Is Nothing Then
                Return "N/A"
            End If

            Return app._applicationLicense.ApplicationName
        End Get
    End Property

    ''' <summary>
    ''' The setter only stores a value while none is set, so the first assignment wins and later
    ''' ones are ignored.
    ''' </summary>
    Public Shared Property Version As Version
        Get
            Dim app = Create()

            Return app._version
        End Get
        Set(ByVal value As Version)
            Dim app = Create()

            If app._version Is Nothing Then
                app._version = value
            End If
        End Set
    End Property

    Public Shared Function BitmapToIcon(ByVal bitmap As Bitmap) As Icon
        Dim handle As IntPtr = bitmap.GetHicon()
        Return Icon.FromHandle(handle)
    End Function

    Public Shared Function IconToBitmap(ByVal icon As Icon) As Bitmap
        ' The bitmap matches the icon's size; premultiplied 32-bit ARGB keeps the icon's
        ' transparency.
        Dim bmp As Bitmap = New Bitmap(icon.Width, icon.Height, Imaging.PixelFormat.Format32bppPArgb)

        Dim g As Graphics = Graphics.FromImage(bmp)
        ' Color.Empty has zero alpha, so the fill leaves every pixel transparent before the icon
        ' is drawn at the origin.
        g.FillRectangle(New SolidBrush(Color.Empty), New Rectangle(0, 0, bmp.Width, bmp.Height))
        g.DrawIcon(icon, 0, 0)
        g.Dispose()

        Return bmp
    End Function

    ''' <summary>
    ''' Splits on Environment.NewLine, then on single spaces, and greedily packs words per input
    ''' line; every input line ends with at least one output line, so the result always ends with a
    ''' newline.
    ''' </summary>
    Public Shared Function WrapText(ByVal text As String, ByVal maxWidth As Integer) As String
        Dim newLineSeparators As String() = New String() {Environment.NewLine}
        Dim result As StringBuilder = New StringBuilder()
        Dim sb As StringBuilder = New StringBuilder()
        Dim lines As String() = text.Split(newLineSeparators, StringSplitOptions.None)

        For Each line As String In lines
            Dim words As String() = line.Split(" ".ToCharArray())

            For Each word As String In words
                ' A word at least maxWidth long flushes any pending text and then takes a line of
                ' its own.
                If (word.Length >= maxWidth) Then
                    If (sb.Length > 0) Then
                        result.AppendLine(sb.ToString())
                    End If

                    result.AppendLine(word)
                    sb = New StringBuilder()
                Else

                    ' The test adds the word's length to the current length without counting the
                    ' joining space. For "aa bb cc" with width 6, "aa bb" reaches 5, then 5 + 2 >=
                    ' 6 flushes it, giving "aa bb" and "cc".
                    If (sb.Length + word.Length >= maxWidth) Then
                        result.AppendLine(sb.ToString())
                        sb = New StringBuilder(word)
                    ElseIf (sb.Length = 0) Then
                        sb.Append(word)
                    Else
                        sb.Append($" {word}")
                    End If
                End If
            Next

            result.AppendLine(sb.ToString())
            sb = New StringBuilder()
        Next

        Return result.ToString()
    End Function

    Public Shared Sub TrimMemory()
        ' Passing -1 for both sizes asks Windows to remove as many pages as it can from the
        ' working set.
        SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, -1, -1)
    End Sub

    Public Shared Sub ForceFullGarbageCollection()
        Dim sw As Stopwatch = New Stopwatch()

        sw.Start()

        ' CompactOnce makes only the next full blocking collection compact the large object heap,
        ' after which the setting returns to its default.
        System.Runtime.GCSettings.LargeObjectHeapCompactionMode = System.Runtime.GCLargeObjectHeapCompactionMode.CompactOnce

        ' Forced, blocking and compacting collection of all generations, so the trim that follows
        ' works on a compacted heap.
        GC.Collect(2, GCCollectionMode.Forced, True, True)

        TrimMemory()

        sw.Stop()

        ' The elapsed time is shown only when debug messages are enabled.
        ReportDebug($"Garbage collection forced for {TimespanToString(sw.Elapsed)}.")

        sw = Nothing
    End Sub

    Public Shared ReadOnly Property Progress As ProgressManager
        Get
            Dim app = Create()

            If app._progressManager Is Nothing Then
                app._progressManager = New ProgressManager
            End If

            Return app._progressManager
        End Get
    End Property

    ''' <summary>
    ''' Picks the largest non-zero component and shows it with the next one down; checks read
    ''' component properties, not totals, so 1 h 5 min gives "1h 5m".
    ''' </summary>
    Public Shared Function TimespanToString(item As TimeSpan) As String
        ' With 10,000,000 ticks per second this is 100 ns per tick.
        Dim nanosecondsPerTick As Double = 1000000000 / TimeSpan.TicksPerSecond

        If item.Days > 0 Then
            Return $"{item.Days}d {item.Hours}h"
        End If

        If item.Hours > 0 Then
            Return $"{item.Hours}h {item.Minutes}m"
        End If

        If item.Minutes > 0 Then
            Return $"{item.Minutes}m {item.Seconds}s"
        End If

        If item.Seconds > 0 Then
            ' Milliseconds are rounded to hundreds with Math.Round's default banker's rounding: 1
            ' s 250 ms gives "1 s 2 * 100ms", and 960 ms rounds to 10.
            Return $"{item.Seconds} s {Math.Round(item.Milliseconds / 100, 0)} * 100ms"
        End If

        ' Exactly 100 ms falls through to the plain "100ms" form; 101 to 999 ms are shown in
        ' hundreds.
        If item.Milliseconds > 100 Then
            Return $"{Math.Round(item.Milliseconds / 100, 0)} * 100ms"
        End If

        If item.Milliseconds > 0 Then
            Return $"{item.Milliseconds}ms"
        End If

        ' Below one millisecond, 5 ticks give 500 ns. Zero and any negative span reach the ticks
        ' form, for example -1 s gives "-10000000ticks".
        Dim totalNanoseconds As Double = Math.Floor(item.Ticks * nanosecondsPerTick)

        If totalNanoseconds > 0 Then
            Return $"{totalNanoseconds}ns"
        End If

        Return $"{item.Ticks}ticks"
    End Function

    ''' <summary>
    ''' Uses decimal steps of 1000 and keeps the sign apart: 2,500,000 gives "2.5 mb" and -1500
    ''' gives "-1.5 kb". The decimal separator follows the current culture.
    ''' </summary>
    Public Shared Function MemoryToString(item As Long) As String
        Dim negative As Boolean = item < 0
        Dim result As String
        Dim value As Double

        ' Math.Abs throws OverflowException for Long.MinValue.
        item = Math.Abs(item)

        Select Case item
            Case Is < 1000
                result = $"{item} b"

            Case Is < 1000000
                value = item / 1000.0
                result = value.ToString("#.###") & " kb"

            Case Is < 1000000000
                value = item / 1000000.0
                result = value.ToString("#.###") & " mb"

            Case Else
                value = item / 1000000000.0
                result = value.ToString("#.###") & " gb"
        End Select

        If negative Then
            result = $"-{result}"
        End If

        Return result
    End Function

    Public Shared ReadOnly Property IsReportingToFile As Boolean
        Get
            Return _isReportingToFile
        End Get
    End Property

    ''' <summary>
    ''' An empty or null name sends the report to standard output; otherwise the file is created or
    ''' overwritten. In both cases Console.Out is replaced, so every Console.WriteLine in the report
    ''' methods goes to the new writer.
    ''' </summary>
    Public Shared Sub ReportToFile(fileName As String)
        Dim app = Create()
        Dim previousWriter As StreamWriter = app._reportStreamWriter

        If String.IsNullOrEmpty(fileName) Then
            Console.WriteLine($"Report will be written directly to console. Time = {Now}.")

            ' AutoFlush keeps output in step with the events raised alongside each write.
            app._reportStreamWriter = New StreamWriter(Console.OpenStandardOutput())
            app._reportStreamWriter.AutoFlush = True
            Console.SetOut(app._reportStreamWriter)

            _isReportingToFile = False
        Else
            app._reportStreamWriter = New StreamWriter(fileName, False)
            app._reportStreamWriter.AutoFlush = True
            Console.SetOut(app._reportStreamWriter)

            Console.WriteLine($"Report file {fileName} created. Time = {Now}.")

            _isReportingToFile = True
        End If

        ' The previous writer is disposed only after Console.Out has been pointed at the new one.
        If previousWriter IsNot Nothing Then
            previousWriter.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' A new indent takes effect at the next group start or end, when the prefix is rebuilt.
    ''' </summary>
    Public Shared Property ReportIndent As String
        Get
            Return _reportIndent
        End Get
        Set
            _reportIndent = Value
        End Set
    End Property

    Public Shared ReadOnly Property ReportLevel As Integer
        Get
            Return _reportingLevel
        End Get
    End Property

    ''' <summary>
    ''' The start event carries the depth before the increment, and EndReportGroup raises its end
    ''' event after the decrement, so a matching start and end report the same level.
    ''' </summary>
    Public Shared Sub StartReportGroup(name As String)
        If Not String.IsNullOrEmpty(name) Then
            Console.WriteLine($"{_reportPreffix} Group {name} started.")
        End If

        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.GroupStart, ReportLevel, name))

        ' A null or empty name is still pushed, so each start needs exactly one EndReportGroup to
        ' keep the depth balanced.
        _reportGroupNames.Push(name)
        _reportingLevel += 1

        UpdatePreffix()
    End Sub

    ''' <summary>
    ''' At depth zero nothing is popped, and an end event is still raised with an empty name at
    ''' level 0.
    ''' </summary>
    Public Shared Sub EndReportGroup()
        Dim groupName As String = String.Empty

        If ReportLevel > 0 Then
            _reportingLevel -= 1
            groupName = _reportGroupNames.Pop()
        End If

        UpdatePreffix()

        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.GroupEnd, ReportLevel, groupName))
    End Sub

    Public Shared Sub ReportInformation(ByVal value As String)
        Console.WriteLine($"{_reportPreffix}{value}")

        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.Info, ReportLevel, value))
    End Sub

    Public Shared Sub ReportWarning(ByVal value As String)
        Console.WriteLine($"{_reportPreffix}{value}")

        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.Warning, ReportLevel, value))
    End Sub

    Public Shared Sub ReportError(ByVal value As String)
        Console.WriteLine($"{_reportPreffix}{value}")

        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.Error, ReportLevel, value))
    End Sub

    ''' <summary>
    ''' Appends each inner exception message in order, for example "value Exception message = A
    ''' Inner exception message = B".
    ''' </summary>
    Public Shared Sub ReportError(ByVal value As String, ByVal ex As Exception)
        Dim message As String = $"{value} Exception message = {ex.Message}"

        While ex.InnerException IsNot Nothing
            ex = ex.InnerException

            message = $"{message} Inner exception message = {ex.Message}"
        End While

        ReportError(message)
    End Sub

    ''' <summary>
    ''' When debug messages are off, neither a console line nor an event is produced.
    ''' </summary>
    Public Shared Sub ReportDebug(ByVal value As String)
        If _debugMessagesEnabled = False Then
            Return
        End If

        Console.WriteLine($"{_reportPreffix}{value}")

        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.Debug, ReportLevel, value))
    End Sub

    ''' <summary>
    ''' Wraps the configuration in its own group, so each item's text is written one indent deeper.
    ''' </summary>
    Public Shared Sub ReportModuleConfiguration(ByVal context As String, ByVal config As ModuleConfiguration)
        StartReportGroup(context)

        For Each configItem As ModuleConfigurationItem In config
            ReportInformation(configItem.ToString())
        Next

        EndReportGroup()
    End Sub

    ''' <summary>
    ''' Repeats ReportIndent once per level: at depth 2 with an indent of two spaces the prefix is
    ''' four spaces.
    ''' </summary>
    Private Shared Sub UpdatePreffix()
        _reportPreffix = String.Empty

        If ReportLevel > 0 Then
            For i As Integer = 1 To ReportLevel
                _reportPreffix &= ReportIndent
            Next
        End If
    End Sub

    Public Shared Property ReportDebugMessages As Boolean
        Get
            Return _debugMessagesEnabled
        End Get
        Set
            _debugMessagesEnabled = Value
        End Set
    End Property

    Public Shared Function AddLicense(licenseName As String, developerId As Integer, licenseCode As String) _
        As LicenseResult

        Return AddLicense(licenseName, developerId, licenseCode, String.Empty)
    End Function

    ''' <summary>
    ''' Checks run in this order: empty arguments, duplicate name, decode result, developer id,
    ''' executable name, platform major version, expiry. The first failure is returned and nothing
    ''' is stored.
    ''' </summary>
    Public Shared Function AddLicense(licenseName As String, developerId As Integer, licenseCode As String,
                                      userId As String) _
        As LicenseResult

        If String.IsNullOrEmpty(licenseName) Then
            Throw New ArgumentException("Parameter License name cannot be null or white space.", "licenseName")
        End If

        If String.IsNullOrEmpty(licenseCode) Then
            Throw New ArgumentException("Parameter License code cannot be null or white space.", "licenseCode")
        End If

        Dim app = CType(Create(), Application)

        ' A duplicate name is rejected before the code is decoded.
        If app._licenses.ContainsKey(licenseName) Then
            Return LicenseResult.LicenseWithSameKeyAlreadyExists
        End If

        Dim newLicense As License = New License(licenseCode)

        If newLicense.Result <> LicenseResult.OK Then
            Return newLicense.Result
        End If

        If newLicense.DeveloperId <> developerId Then
            System.Threading.Thread.Sleep(100)

            Return LicenseResult.DeveloperIdDoesNotMatch
        End If

        Dim asmInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo

        asmInfo = New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())

        ' The license must name the current application's assembly, as reported by
        ' My.Application.Info.
        If newLicense.ExeName <> My.Application.Info.AssemblyName Then
            System.Threading.Thread.Sleep(100)

            Return LicenseResult.ExeNameDoesNotMatch
        End If

        ' The platform version compared is the major version of the assembly containing this
        ' class, not of the executable.
        asmInfo = New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(Application).Assembly)

        If newLicense.PlatformMajorVersion <> asmInfo.Version.Major Then
            System.Threading.Thread.Sleep(100)

            Return LicenseResult.PlatformVersionDoesNotMatch
        End If

        ' A fixed expiry rejects the license only once the current time is more than one day past
        ' the stored expiration date.
        If (newLicense.HasFixedExpirationDate AndAlso
            DateTime.Now > newLicense.FixedExpirationDate.AddDays(1)) Then
            System.Threading.Thread.Sleep(100)

            Return LicenseResult.LicenseHasExpired
        End If

        app.AddLicense(licenseName, newLicense)

        Return LicenseResult.OK
    End Function

    ''' <summary>
    ''' Only the first license added, when the table is empty, becomes the application license that
    ''' Name and ApplicationLicense report.
    ''' </summary>
    Private Sub AddLicense(key As String, item As License)
        Dim app = CType(Create(), Application)

        If app._licenses.Count = 0 Then
            app._applicationLicense = item
        End If

        app._licenses.Add(key, item)
    End Sub

    Public Shared ReadOnly Property ApplicationLicense() As License
        Get
            Dim app = CType(Create(), Application)

            Return app._applicationLicense
        End Get
    End Property

    ''' <summary>
    ''' Returns a license only when it is stored under the key "Core" and its own module name is
    ''' also "Core"; otherwise Nothing.
    ''' </summary>
    Public Shared ReadOnly Property CoreLicense As License
        Get
            Dim app = CType(Create(), Application)

            Dim foundLicense As License

            If (app._licenses.ContainsKey("Core")) Then
                foundLicense = app._licenses("Core")
            Else
                Return Nothing
            End If

            If (foundLicense.ModuleName <> "Core") Then
                Return Nothing
            End If

            Return foundLicense
        End Get
    End Property

    ''' <summary>
    ''' True only when the file existed and was deleted; a missing file and any exception both give
    ''' False.
    ''' </summary>
    Public Shared Function TryDeleteFile(ByVal fileName As String) As Boolean
        Try
            Dim fi As FileInfo = New FileInfo(fileName)

            If fi.Exists Then
                fi.Delete()

                Return True
            End If

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function TryGetDoubleFromString(value As String, ByRef result As Double) As Boolean
        Return TryGetDoubleFromString(value, False, result)
    End Function

    ''' <summary>
    ''' Rewrites the text to use the separator the culture was found to accept, then parses it with
    ''' current culture rules. In a comma-decimal culture "2.5" becomes "2,5" and parses as 2.5.
    ''' </summary>
    Private Shared Function TryGetDoubleFromString(value As Object, altSeparator As Boolean, ByRef result As Double) _
        As Boolean

        Try
            If value Is Nothing Then
                Return False
            End If

            Dim parsed As Double

            If (_nullableBoolean.HasValue = False) Then
                ' NumberStyles.Float does not allow group separators, so "1,1" parses only where
                ' the comma is the decimal separator.
                _nullableBoolean = Double.TryParse("1,1", NumberStyles.Float, CultureInfo.CurrentCulture, parsed)
            End If

            If (_nullableBoolean.GetValueOrDefault()) Then
                value = DirectCast(value, String).Replace(".", ",")
            Else
                value = DirectCast(value, String).Replace(",", ".")
            End If

            ' On the first failure the cached culture check is cleared and one retry runs on the
            ' rewritten text with a fresh check; a second failure returns False.
            If (Double.TryParse(DirectCast(value, String), parsed) = False) Then
                If (altSeparator = False) Then
                    _nullableBoolean = Nothing

                    Return TryGetDoubleFromString(value, True, result)
                End If

                Return False
            End If

            result = parsed

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Classifies by the highest character code: blank gives Unknown, any code above 255 gives
    ''' Unicode at once, otherwise any code above 127 gives Codepage, else ASCII. "é" (233) is
    ''' Codepage and "€" (8364) is Unicode.
    ''' </summary>
    Public Shared Function GetStringEncoding(ByVal item As String) As StringEncoding
        Dim isNonAscii As Boolean = False

        If String.IsNullOrWhiteSpace(item) Then
            Return StringEncoding.Unknown
        End If

        For i As Integer = 0 To item.Length - 1
            Dim code As Integer = AscW(item(i))

            If (code > MaxCodepageCode) Then
                Return StringEncoding.Unicode
            End If

            If (code > MaxAsciiCode) Then
                isNonAscii = True
            End If
        Next

        If (isNonAscii) Then
            Return StringEncoding.Codepage
        End If

        Return StringEncoding.ASCII
    End Function

    Public Shared Function EqualsWithTolerance(ByVal first As Double, ByVal second As Double, ByVal tolerance As Double _
                                              ) As Boolean
        ' Inclusive test: 1.0 and 1.1 with tolerance 0.1 count as equal only if the floating-point
        ' difference does not exceed 0.1.
        Return Math.Abs(first - second) <= tolerance
    End Function

#Region "Destructors"

    ''' <summary>
    ''' Sets the instance fields and the shared instance to Nothing, so the next Create starts over;
    ''' shared report state such as depth, prefix, group names and the debug flag is left as it is.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If disposing Then
                _unitUtility = Nothing

                _progressManager = Nothing

                _version = Nothing

                _reportStreamWriter = Nothing

                _licenses = Nothing

                _applicationLicense = Nothing

                _app = Nothing
            End If
        End If

        disposed = True
    End Sub

    Private disposed As Boolean

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

#End Region
End Class
