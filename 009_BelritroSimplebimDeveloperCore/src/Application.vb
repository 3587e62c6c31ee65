Option Explicit On

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Belritro.Simplebim.Developer.Core.Licensing
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.Settings
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' Application singleton.
''' </summary>
Public NotInheritable Class Application
    Implements IDisposable

#Region "Singleton"

    ''' <summary>
    ''' Private singleton instance.
    ''' </summary>
    Private Shared m_app As Application

    ''' <summary>
    ''' Creates application instance if it does not already exist and returns the app.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function Create() As Application
        If m_app Is Nothing Then
            m_app = New Application

            m_app.m_unitUtility = New UnitUtility

            m_app.m_licenses = New Dictionary(Of String, License)

            m_app.m_settings = New ApplicationSettings

            ' This runs only when the singleton is first built, so a ReportDebugMessages value
            ' set before the first Create call is reset to False here; a Dispose followed by a
            ' new Create resets it again.
            m_reportDebugMessages = False
        End If
        Return m_app
    End Function

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Creates an apllication instance.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region

    Public Shared Sub TrimMemory()
        ' Passing -1 for both sizes asks Windows to remove as many pages as possible from the
        ' process working set. The return value is ignored.
        SetWorkingSetSize(Process.GetCurrentProcess.Handle, New IntPtr(-1), New IntPtr(-1))
    End Sub

    <DllImport("kernel32")>
    Public Shared Function SetProcessWorkingSetSize(ByVal handle As IntPtr, ByVal minSize As Integer, ByVal maxSize As Integer) As Integer

    End Function

    <DllImport("kernel32", EntryPoint:="SetProcessWorkingSetSize")>
    Private Shared Function SetWorkingSetSize(ByVal handle As IntPtr, ByVal minSize As IntPtr, ByVal maxSize As IntPtr) As Integer

    End Function

    Public Shared Sub ForceFullGarbageCollection()
        Dim timer As Stopwatch = Nothing

        timer = New Stopwatch
        timer.Start()

        ' CompactOnce applies to the next blocking full collection only and then reverts to
        ' the default, so it must be set right before the collection below.
        GCSettings.LargeObjectHeapCompactionMode = GCLargeObjectHeapCompactionMode.CompactOnce

        ' Generation 2 means a full collection, forced, blocking and compacting, so the large
        ' object heap is compacted as well.
        GC.Collect(2, GCCollectionMode.Forced, True, True)

        ' Trimming comes after the collection so that pages freed by the compaction can leave
        ' the working set.
        TrimMemory()

        timer.Stop()
        ' The elapsed time is printed only while debug reporting is on.
        ReportDebug(String.Format("Garbage collection done. Elapsed time: {0}", TimespanToString(timer.Elapsed)))

        timer = Nothing
    End Sub

    ''' <summary>
    ''' Private unit utility field.
    ''' </summary>
    Private m_unitUtility As UnitUtility

    ''' <summary>
    ''' Static unit utility property.
    ''' </summary>
    ''' <value></value>
    Public Shared ReadOnly Property UnitUtility As UnitUtility
        Get
            Return Create().m_unitUtility
        End Get
    End Property

    ''' <summary>
    ''' Private settings utility field.
    ''' </summary>
    Private m_settings As ApplicationSettings

    ''' <summary>
    ''' Static settings property.
    ''' </summary>
    ''' <value></value>
    Public Shared ReadOnly Property Settings As ApplicationSettings
        Get
            Return Create().m_settings
        End Get
    End Property

    ''' <summary>
    ''' Static application name property.
    ''' </summary>
    ''' <value></value>
    Public Shared ReadOnly Property Name As String
        Get
            Dim app As Application = Create()

            If app.m_applicationLicense IsNot Nothing Then
                Return app.m_applicationLicense.ApplicationName
            End If

            ' This fixed name is returned until a license has been registered.
            Return "JalroNia"
        End Get
    End Property

    ''' <summary>
    ''' The edition name shown after the version (part 021's About dialog reads it); empty until set.
    ''' </summary>
    Public Shared Property Edition As String

    ''' <summary>
    ''' Gets or sets assembly version.
    ''' </summary>
    ''' <value></value>
    Public Shared Property Version As Version
        Get
            Return Create().m_version
        End Get
        Set(value As Version)
            Dim app As Application = Create()

            ' The version can be set only once; later assignments are ignored. Assigning
            ' Nothing leaves it open for a later set.
            If app.m_version Is Nothing Then
                app.m_version = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Private version field.
    ''' </summary>
    Private m_version As Version

    ''' <summary>
    ''' Converts bitmap to icon.
    ''' </summary>
    ''' <param name="bitmap">Bitmap.</param>
    ''' <returns>Icon.</returns>
    Public Shared Function BitmapToIcon(ByVal bitmap As Bitmap) As Icon
        Return Icon.FromHandle(bitmap.GetHicon())
    End Function

    ''' <summary>
    ''' Converts icon to bitmap.
    ''' </summary>
    ''' <param name="icon">Icon.</param>
    ''' <returns>Bitmap.</returns>
    Public Shared Function IconToBitmap(ByVal icon As Icon) As Bitmap
        ' The caller owns and must dispose the returned bitmap; the graphics object is
        ' disposed before returning.
        Dim bmp As New Bitmap(icon.Width, icon.Height, PixelFormat.Format32bppPArgb)
        With Graphics.FromImage(bmp)
            Using brush As New SolidBrush(Color.Empty)
                .FillRectangle(brush, New Rectangle(0, 0, bmp.Width, bmp.Height))
            End Using
            .DrawIcon(icon, 0, 0)
            .Dispose()
        End With
        Return bmp
    End Function

    ''' <summary>
    ''' Private stream writer field.
    ''' </summary>
    Private m_streamWriter As StreamWriter

    ''' <summary>
    ''' Wraps text to pre-determined max width.
    ''' </summary>
    ''' <param name="text">Text.</param>
    ''' <param name="maxWidth">Width.</param>
    ''' <returns>Wrap text.</returns>
    Public Shared Function WrapText(text As String, maxWidth As Integer) As String
        Dim separators As String() = New String() {Environment.NewLine}
        Dim result As New StringBuilder
        Dim lineBuilder As New StringBuilder
        Dim paragraphs As String() = text.Split(separators, StringSplitOptions.None)

        For paragraphIndex As Integer = 0 To paragraphs.Length - 1
            Dim words As String() = paragraphs(paragraphIndex).Split(" ".ToCharArray)

            For wordIndex As Integer = 0 To words.Length - 1
                Dim word As String = words(wordIndex)

                ' A word of maxWidth characters or more goes on a line of its own, unbroken.
                ' With maxWidth zero or negative, every word gets its own line.
                If word.Length < maxWidth Then
                    ' The separating space is not counted here, yet a line still never exceeds
                    ' maxWidth: a word is appended only while length plus word is below
                    ' maxWidth. With maxWidth 10, "abcde" plus "fghi" gives "abcde fghi" (10
                    ' characters), while "abcde" plus "fghij" starts a new line.
                    If lineBuilder.Length + word.Length >= maxWidth Then
                        result.AppendLine(lineBuilder.ToString)
                        lineBuilder = New StringBuilder(word)
                    ElseIf lineBuilder.Length <> 0 Then
                        lineBuilder.Append(String.Format(" {0}", word))
                    Else
                        lineBuilder.Append(word)
                    End If
                Else
                    If lineBuilder.Length > 0 Then
                        result.AppendLine(lineBuilder.ToString)
                    End If

                    result.AppendLine(word)
                    lineBuilder = New StringBuilder
                End If
            Next

            ' Every paragraph, including an empty one, ends with a line break, so the result
            ' always ends with a line break. A null text throws on the Split above.
            result.AppendLine(lineBuilder.ToString)
            lineBuilder = New StringBuilder
        Next

        Return result.ToString
    End Function

#Region "Licensing"

    ''' <summary>
    ''' Private developer licenses collection field.
    ''' </summary>
    Private m_licenses As Dictionary(Of String, License)

    ''' <summary>
    ''' Adds new license.
    ''' </summary>
    ''' <param name="licenseName">License name.</param>
    ''' <param name="developerId">Developer id.</param>
    ''' <param name="licenseCode">License code.</param>
    ''' <returns>License Result.</returns>
    ''' <exception cref="System.ArgumentException">Argument null exception.</exception>
    Public Shared Function AddLicense(ByVal licenseName As String, ByVal developerId As Integer, ByVal licenseCode As String) As LicenseResult
        Return AddLicense(licenseName, developerId, licenseCode, String.Empty)
    End Function

    ''' <summary>
    ''' Adds new license.
    ''' </summary>
    ''' <param name="licenseName">License name.</param>
    ''' <param name="developerId">Developer id.</param>
    ''' <param name="licenseCode">License code.</param>
    ''' <param name="userId">User id.</param>
    ''' <returns>License Result.</returns>
    ''' <exception cref="System.ArgumentException">Argument null exception.</exception>
    Public Shared Function AddLicense(ByVal licenseName As String, ByVal developerId As Integer, ByVal licenseCode As String, ByVal userId As String) As LicenseResult
        Dim app As Application = Nothing
        Dim newLicense As License = Nothing
        Dim assemblyInformation As AssemblyInfo = Nothing

        If String.IsNullOrEmpty(licenseName) Then
            Throw New ArgumentException("License name is invalid.", "licenseName")
        End If

        If String.IsNullOrEmpty(licenseCode) Then
            Throw New ArgumentException("License code is invalid.", "licenseCode")
        End If

        app = Create()

        ' A duplicate name is rejected before the code is parsed, and LatestLicenseMessage is
        ' not updated on this path, on a parse failure or on a developer id mismatch, so it
        ' can still hold the message from an earlier call.
        If app.m_licenses.ContainsKey(licenseName) Then
            Return LicenseResult.LicenseWithSameKeyAlreadyExists
        End If

        newLicense = New License(licenseCode)

        ' Checks run in a fixed order: code validity, developer id, executable name, platform
        ' major version, then expiry. Only the first failure is reported.
        If newLicense.Result <> LicenseResult.OK Then
            Return newLicense.Result
        End If

        If newLicense.CustomerId <> developerId Then
            ' Every rejection after a successful parse waits 100 ms before returning;
            ' duplicate names and unparsable codes return at once.
            Thread.Sleep(100)
            Return LicenseResult.DeveloperIdDoesNotMatch
        End If

        assemblyInformation = New AssemblyInfo(Assembly.GetExecutingAssembly)

        If newLicense.ExeName <> My.Application.Info.AssemblyName Then
            Thread.Sleep(100)
            app.m_latestLicenseMessage = String.Format("Invalid license code for license `{0}`: {1}", My.Application.Info.AssemblyName, newLicense.ExeName)
            Return LicenseResult.ExeNameDoesNotMatch
        End If

        assemblyInformation = New AssemblyInfo(GetType(Application).Assembly)

        ' Only the major version of the assembly that holds this class is compared, so any 3.x
        ' build accepts a version 3 license.
        If newLicense.ProductVersion <> assemblyInformation.Version.Major Then
            Thread.Sleep(100)
            app.m_latestLicenseMessage = String.Format("Invalid license version. Installed/Required: {0}/{1}.", assemblyInformation.Version.Major, newLicense.ProductVersion)
            Return LicenseResult.PlatformVersionDoesNotMatch
        End If

        If newLicense.HasFixedExpirationDate Then
            ' The comparison is against the expiry date plus one day, so a license dated on
            ' day D is still accepted for the whole of day D when that date has no time part.
            If DateTime.Now > newLicense.FixedExpirationDate.AddDays(1) Then
                Thread.Sleep(100)
                app.m_latestLicenseMessage = String.Format("License expired on {0}.", newLicense.FixedExpirationDate.ToShortDateString)
                Return LicenseResult.LicenseHasExpired
            End If
        End If

        ' The license is stored only after every check has passed; a rejected code leaves the
        ' collection unchanged.
        app.RegisterLicense(licenseName, newLicense)

        app.m_latestLicenseMessage = "The license is valid."

        Return LicenseResult.OK
    End Function

    ''' <summary>
    ''' Stores a validated license; the first one becomes the application license.
    ''' </summary>
    ''' <param name="licenseName">License name.</param>
    ''' <param name="newLicense">License.</param>
    Private Sub RegisterLicense(ByVal licenseName As String, ByVal newLicense As License)
        Dim app As Application = Create()

        ' The first license registered becomes the application license, whatever its name, and
        ' it is never replaced by later registrations. This also changes the value of Name.
        If app.m_licenses.Count = 0 Then
            app.m_applicationLicense = newLicense
        End If

        app.m_licenses.Add(licenseName, newLicense)
    End Sub

    ''' <summary>
    ''' Gets application license.
    ''' </summary>
    ''' <value></value>
    Public Shared ReadOnly Property ApplicationLicense As License
        Get
            Return Create().m_applicationLicense
        End Get
    End Property

    ''' <summary>
    ''' Private latest license message field.
    ''' </summary>
    Private m_latestLicenseMessage As String

    ''' <summary>
    ''' Private application license field.
    ''' </summary>
    Private m_applicationLicense As License

    ''' <summary>
    ''' Static core license attribute.
    ''' </summary>
    ''' <value></value>
    Public Shared ReadOnly Property CoreLicense As License
        Get
            Dim app As Application = Create()

            ' Both the key and the license's own product name must match; a license stored
            ' under this key for another product yields Nothing.
            If app.m_licenses.ContainsKey("Belritro.Simplebim") Then
                Dim coreItem As License = app.m_licenses("Belritro.Simplebim")

                If coreItem.ProductName <> "Belritro.Simplebim" Then
                    Return Nothing
                End If

                Return coreItem
            End If

            Return Nothing
        End Get

    End Property

    ''' <summary>
    ''' Gets latest license message.
    ''' </summary>
    ''' <value></value>
    Public Shared ReadOnly Property LatestLicenseMessage As String
        Get
            Return Create().m_latestLicenseMessage
        End Get
    End Property

#End Region

#Region "File Operations"

    ''' <summary>
    ''' Tries to delete existing file.
    ''' </summary>
    ''' <param name="fileName">File name.</param>
    ''' <returns>Success.</returns>
    Public Shared Function TryDeleteFile(fileName As String) As Boolean
        ' Both a missing file and a failed delete return False, so the two cases cannot be
        ' told apart.
        Try
            Dim file As New FileInfo(fileName)

            If file.Exists Then
                file.Delete()
                Return True
            End If

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Parsing"

    ''' <summary>
    ''' Encodes double value as invariant-culture string.
    ''' </summary>
    ''' <param name="value">Double value.</param>
    ''' <returns>Encoded string.</returns>
    Public Shared Function EncodeDoubleAsStringInvariantCulture(value As Double) As String
        ' The "r" round-trip format keeps full precision, and the "." separator it produces is
        ' accepted by TryGetDoubleFromString in any culture.
        Return value.ToString("r", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Tries to decode double value from string.
    ''' </summary>
    ''' <param name="value">String value.</param>
    ''' <param name="result">Result value.</param>
    ''' <returns>Success.</returns>
    Public Shared Function TryGetDoubleFromString(ByVal value As String, ByRef result As Double) As Boolean
        Try
            Dim decimalSeparator As String = Nothing

            If Not String.IsNullOrWhiteSpace(value) Then
                decimalSeparator = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Else
                Return False
            End If

            ' Mapping "." to the current decimal separator lets invariant-style text parse in
            ' cultures that use another separator. In a culture with "," as decimal and "." as
            ' group separator, "1.000" becomes "1,000" and parses as 1, not 1000.
            If decimalSeparator <> "." Then
                value = value.Replace(".", decimalSeparator)
            End If

            ' This parses with the current culture and the default number styles, so "," may
            ' still be read as a group separator where the culture uses one.
            Return Double.TryParse(value, result)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tries to parse value from string.
    ''' </summary>
    ''' <param name="value">Value.</param>
    ''' <param name="result">Result.</param>
    ''' <returns>Success.</returns>
    Public Shared Function TryGetArgbValue(ByVal value As String, ByRef result As Color) As Boolean
        Dim parts As String() = Nothing
        Dim alpha As Integer, red As Integer, green As Integer, blue As Integer

        If String.IsNullOrWhiteSpace(value) Then
            Return False
        End If

        parts = value.Split(";"c)

        ' Three parts are read as red;green;blue and give an opaque colour; four parts are
        ' alpha;red;green;blue. "255;0;0" gives opaque red. Each channel must be in 0 to 255,
        ' and result is left untouched on any failure.
        If parts.Length = 3 Then
            If Not Integer.TryParse(parts(0), red) Then Return False
            If Not Integer.TryParse(parts(1), green) Then Return False
            If Not Integer.TryParse(parts(2), blue) Then Return False

            If red < 0 OrElse red > MAX_CODEPAGE_CODE Then Return False
            If green < 0 OrElse green > MAX_CODEPAGE_CODE Then Return False
            If blue < 0 OrElse blue > MAX_CODEPAGE_CODE Then Return False

            result = Color.FromArgb(red, green, blue)

            Return True
        ElseIf parts.Length = 4 Then
            If Not Integer.TryParse(parts(0), alpha) Then Return False
            If Not Integer.TryParse(parts(1), red) Then Return False
            If Not Integer.TryParse(parts(2), green) Then Return False
            If Not Integer.TryParse(parts(3), blue) Then Return False

            If red < 0 OrElse red > MAX_CODEPAGE_CODE Then Return False
            If green < 0 OrElse green > MAX_CODEPAGE_CODE Then Return False
            If blue < 0 OrElse blue > MAX_CODEPAGE_CODE Then Return False
            If alpha < 0 OrElse alpha > MAX_CODEPAGE_CODE Then Return False

            result = Color.FromArgb(alpha, red, green, blue)

            Return True
        End If

        Return False
    End Function

#End Region

#Region "String Encodings"

    ''' <summary>
    ''' CONST: Max ASCII code.
    ''' </summary>
    Public Const MAX_ASCII_CODE As Integer = 127

    ''' <summary>
    ''' CONST: Max codepage code.
    ''' </summary>
    Public Const MAX_CODEPAGE_CODE As Integer = 255

    ''' <summary>
    ''' Gets string encoding.
    ''' </summary>
    ''' <param name="item">String.</param>
    ''' <returns>String encoding.</returns>
    Public Shared Function GetStringEncoding(item As String) As StringEncoding
        Dim currentCode As Integer = Nothing
        Dim hasCodepageCharacters As Boolean = False
        Dim maxPosition As Integer = Nothing

        ' Null, empty and whitespace-only strings are Unknown rather than ASCII.
        If String.IsNullOrWhiteSpace(item) Then
            Return StringEncoding.Unknown
        End If

        maxPosition = item.Length - 1

        For position As Integer = 0 To maxPosition
            currentCode = AscW(item(position))

            ' Any character above 255 makes the whole string Unicode at once. Otherwise a
            ' single character in 128 to 255 makes it Codepage: "café" is Codepage because é
            ' is 233.
            If currentCode > MAX_CODEPAGE_CODE Then
                Return StringEncoding.Unicode
            End If

            If Not hasCodepageCharacters AndAlso currentCode > MAX_ASCII_CODE Then
                hasCodepageCharacters = True
            End If
        Next

        If Not hasCodepageCharacters Then
            Return StringEncoding.ASCII
        End If

        Return StringEncoding.Codepage
    End Function

#End Region

#Region "General Metrics"

    ''' <summary>
    ''' Checks if two values are equal with tolerance.
    ''' </summary>
    ''' <param name="first">First value.</param>
    ''' <param name="second">Second value.</param>
    ''' <param name="tolerance">Tolerance.</param>
    ''' <returns>True if equal.</returns>
    Public Shared Function EqualsWithTolerance(first As Double, second As Double, tolerance As Double) As Boolean
        ' The bound is inclusive. A NaN operand or a negative tolerance always gives False.
        Return Math.Abs(first - second) <= tolerance
    End Function

    ''' <summary>
    ''' Checks if input regular expression is valid.
    ''' </summary>
    ''' <param name="pattern">Pattern.</param>
    ''' <param name="ex">Exception (if not valid).</param>
    ''' <returns>True if pattern is valid regular expression.</returns>
    Public Shared Function IsRegularExpressionValid(pattern As String, ByRef ex As Exception) As Boolean
        Return IsRegularExpressionValid(pattern, RegexOptions.None, ex)
    End Function

    ''' <summary>
    ''' Checks if input regular expression is valid.
    ''' </summary>
    ''' <param name="pattern">Pattern.</param>
    ''' <param name="options">Regular expression options.</param>
    ''' <param name="ex">Exception (if not valid).</param>
    ''' <returns>True if pattern is valid regular expression.</returns>
    Public Shared Function IsRegularExpressionValid(pattern As String, options As RegexOptions, ByRef ex As Exception) As Boolean
        ' A null pattern also lands in the catch and returns False. On success ex is left as
        ' it was.
        Try
            Dim expression As New Regex(pattern, options)
            Return True
        Catch exception As Exception
            ex = exception
            Return False
        End Try
    End Function

#End Region

#Region "TextProcessor"

    ''' <summary>
    ''' Removes prefix from text.
    ''' </summary>
    ''' <param name="item">Item.</param>
    ''' <param name="prefix">Prefix.</param>
    ''' <param name="caseSensitive">Case sensitivity.</param>
    ''' <returns>Value.</returns>
    Public Shared Function RemovePrefix(item As String, prefix As String, ByVal caseSensitive As Boolean) As String
        ' Null or empty input, or an empty prefix, returns the item unchanged.
        If String.IsNullOrEmpty(item) Then
            Return item
        End If

        If String.IsNullOrEmpty(prefix) Then
            Return item
        End If

        If caseSensitive Then
            If item.StartsWith(prefix) Then
                Return item.Remove(0, prefix.Length)
            End If

            Return item
        End If

        ' The case-insensitive match uses current culture rules.
        If item.StartsWith(prefix, StringComparison.CurrentCultureIgnoreCase) Then
            Return item.Remove(0, prefix.Length)
        End If

        Return item
    End Function

    ''' <summary>
    ''' Removes postfix from text.
    ''' </summary>
    ''' <param name="item">Item.</param>
    ''' <param name="postfix">Postfix.</param>
    ''' <param name="caseSensitive">Case sensitivity.</param>
    ''' <returns>Value.</returns>
    Public Shared Function RemovePostfix(item As String, postfix As String, ByVal caseSensitive As Boolean) As String
        If String.IsNullOrEmpty(item) Then
            Return item
        End If

        If String.IsNullOrEmpty(postfix) Then
            Return item
        End If

        If caseSensitive Then
            If item.EndsWith(postfix) Then
                Return item.Remove(item.Length - postfix.Length)
            End If

            Return item
        End If

        If item.EndsWith(postfix, StringComparison.CurrentCultureIgnoreCase) Then
            Return item.Remove(item.Length - postfix.Length)
        End If

        Return item
    End Function

#End Region

#Region "Logging"

    ''' <summary>
    ''' Report to console event.
    ''' </summary>
    Public Shared Event EventLogItemAdded As EventLogItemAddedEventHandler

    ''' <summary>
    ''' Private report level value.
    ''' </summary>
    Private Shared m_reportLevel As Integer

    ''' <summary>
    ''' Names of the open report groups, innermost on top.
    ''' </summary>
    Private Shared m_reportGroupNames As New Stack(Of String)

    ''' <summary>
    ''' Private indent unit for one report level.
    ''' </summary>
    Private Shared m_reportIndent As String = "  "

    ''' <summary>
    ''' Private current indent built for the current report level.
    ''' </summary>
    Private Shared m_currentIndent As String = String.Empty

    ''' <summary>
    ''' Private report to file state variable.
    ''' </summary>
    Private Shared m_reportToFile As Boolean

    ''' <summary>
    ''' Gets boolean value that indicates if console output is written to a file.
    ''' </summary>
    ''' <value></value>
    Public Shared ReadOnly Property IsReportingToFile As Boolean
        Get
            Return m_reportToFile
        End Get
    End Property

    ''' <summary>
    ''' Gets the report log that ReportToFile opens.
    ''' </summary>
    Public Shared ReadOnly Property ApplicationLog As New ApplicationLog

    ''' <summary>
    ''' Reports to file.
    ''' </summary>
    ''' <param name="fileName">File name.</param>
    Public Shared Sub ReportToFile(fileName As String)
        Dim app As Application = Create()

        ' An empty or null name sends console output back to standard output and clears the
        ' file flag.
        If String.IsNullOrEmpty(fileName) Then
            Console.WriteLine(String.Format("{0}", Now))

            If app.m_streamWriter IsNot Nothing Then app.m_streamWriter.Dispose()
            app.m_streamWriter = New StreamWriter(Console.OpenStandardOutput())
            app.m_streamWriter.AutoFlush = True
            Console.SetOut(app.m_streamWriter)

            m_reportToFile = False
            Return
        End If

        ' An existing file is overwritten rather than appended to. AutoFlush keeps the file
        ' current after each line.
        If app.m_streamWriter IsNot Nothing Then app.m_streamWriter.Dispose()
        app.m_streamWriter = New StreamWriter(fileName, False)
        app.m_streamWriter.AutoFlush = True
        Console.SetOut(app.m_streamWriter)

        Console.WriteLine(String.Format("{0} {1}", fileName, Now))

        m_reportToFile = True
        ApplicationLog.OnCreated()
    End Sub

    ''' <summary>
    ''' Gets or sets report indent.
    ''' </summary>
    ''' <value></value>
    Public Shared Property ReportIndent As String
        Get
            Return m_reportIndent
        End Get
        Set(value As String)
            m_reportIndent = value
        End Set
    End Property

    ''' <summary>
    ''' Gets report level.
    ''' </summary>
    ''' <value></value>
    Public Shared ReadOnly Property ReportLevel As Integer
        Get
            Return m_reportLevel
        End Get
    End Property

    ''' <summary>
    ''' Starts reporting group.
    ''' </summary>
    ''' <param name="name">Group name.</param>
    Public Shared Sub StartReportGroup(name As String)
        If Not String.IsNullOrEmpty(name) Then
            Console.WriteLine(String.Format("{0}+ {1}", m_currentIndent, name))
        End If

        ' The event carries the level before the increment, and the heading line uses the
        ' outer indent. An empty name prints nothing but still opens a level.
        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.GroupStart, ReportLevel, name))

        m_reportGroupNames.Push(name)
        m_reportLevel += 1

        RefreshIndent()
    End Sub

    ''' <summary>
    ''' Ends reporting group.
    ''' </summary>
    Public Shared Sub EndReportGroup()
        ' The level never drops below zero, so extra calls are harmless. The event carries the
        ' level after the decrement and the name of the group it closes.
        Dim groupName As String = String.Empty

        If ReportLevel > 0 Then
            m_reportLevel -= 1
            If m_reportGroupNames.Count > 0 Then groupName = m_reportGroupNames.Pop()
        End If

        RefreshIndent()

        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.GroupEnd, ReportLevel, groupName))
    End Sub

    ''' <summary>
    ''' Ends reporting groups until the given level is reached.
    ''' </summary>
    ''' <param name="level">Level.</param>
    Public Shared Sub EndReportGroup(level As Integer)
        ' This stops at the given level or at zero, whichever comes first; a level at or above
        ' the current one does nothing.
        While ReportLevel > 0 AndAlso ReportLevel > level
            EndReportGroup()
        End While
    End Sub

    ''' <summary>
    ''' Reports information.
    ''' </summary>
    ''' <param name="value">Value.</param>
    Public Shared Sub ReportInformation(value As String)
        Console.WriteLine(String.Format("{0}{1}", m_currentIndent, value))

        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.Info, ReportLevel, value))
    End Sub

    ''' <summary>
    ''' Reports warning.
    ''' </summary>
    ''' <param name="value">Value.</param>
    Public Shared Sub ReportWarning(value As String)
        Console.WriteLine(String.Format("{0}{1}", m_currentIndent, value))

        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.Warning, ReportLevel, value))
    End Sub

    ''' <summary>
    ''' Reports warning.
    ''' </summary>
    ''' <param name="value">Value.</param>
    ''' <param name="ex">Exception.</param>
    Public Shared Sub ReportWarning(value As String, ByVal ex As Exception)
        ReportWarning(String.Format("{0}. {1}", value, GetExceptionName(ex)))

        GetStackTrace(ex, True)
    End Sub

    ''' <summary>
    ''' Reports error.
    ''' </summary>
    ''' <param name="value">Value.</param>
    Public Shared Sub ReportError(value As String)
        Console.WriteLine(String.Format("{0}{1}", m_currentIndent, value))

        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.Error, ReportLevel, value))
    End Sub

    ''' <summary>
    ''' Reports error.
    ''' </summary>
    ''' <param name="value">Value.</param>
    ''' <param name="ex">Exception.</param>
    Public Shared Sub ReportError(value As String, ByVal ex As Exception)
        ReportError(String.Format("{0}. {1}", value, GetExceptionName(ex)))

        GetStackTrace(ex, True)
    End Sub

    ''' <summary>
    ''' Reports debug message.
    ''' </summary>
    ''' <param name="value">Value.</param>
    Public Shared Sub ReportDebug(value As String)
        If Not m_reportDebugMessages Then
            Return
        End If

        Console.WriteLine(String.Format("{0}{1}", m_currentIndent, value))

        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.Debug, ReportLevel, value))
    End Sub

    ''' <summary>
    ''' Reports debug.
    ''' </summary>
    ''' <param name="value">Value.</param>
    ''' <param name="ex">Exception.</param>
    Public Shared Sub ReportDebug(value As String, ex As Exception)
        Dim result As String = Nothing

        If Not m_reportDebugMessages Then
            Return
        End If

        result = String.Format("{0}. {1}", value, GetExceptionName(ex))

        Console.WriteLine(String.Format("{0}{1}", m_currentIndent, result))

        RaiseEvent EventLogItemAdded(New EventLogItemEventArgs(EventLogItemType.Debug, ReportLevel, value))

        GetStackTrace(ex, True)
    End Sub

    ''' <summary>
    ''' Gets exception name.
    ''' </summary>
    ''' <param name="ex">Exception.</param>
    ''' <returns>Exception name.</returns>
    Public Shared Function GetExceptionName(ByVal ex As Exception) As String
        Dim result As String = Nothing

        result = ex.Message

        ' Messages run from the outermost exception inward, joined by ". ": outer "A" with
        ' inner "B" gives "A. B". A null exception throws on the first Message access.
        While ex.InnerException IsNot Nothing
            ex = ex.InnerException
            result = String.Format("{1}. {0}", ex.Message, result)
        End While

        Return result
    End Function

    ''' <summary>
    ''' Gets stack trace lines and optionally reports them.
    ''' </summary>
    ''' <param name="ex">Exception.</param>
    ''' <param name="report">Report info.</param>
    ''' <returns>List of trace lines.</returns>
    Public Shared Function GetStackTrace(ByVal ex As Exception, ByVal report As Boolean) As List(Of String)
        Dim result As List(Of String) = Nothing

        If report Then
            ' The level is raised once here and once more by StartReportGroup, so trace lines
            ' print two indent steps deeper than the caller's message. The matching
            ' EndReportGroup and the decrement below undo both steps, leaving the level as it
            ' was on entry.
            m_reportLevel += 1

            RefreshIndent()

            StartReportGroup("Stack Trace")
        End If

        result = New List(Of String)

        GetTraceLines(ex, report, result)

        If report Then
            EndReportGroup()

            m_reportLevel -= 1
            RefreshIndent()
        End If

        Return result
    End Function

    Private Shared Sub GetTraceLines(ByVal ex As Object, ByVal report As Boolean, ByVal result As List(Of String))
        ' The recursion comes first, so the innermost exception's frames are listed before the
        ' outer ones. A non-exception argument throws InvalidCastException.
        If CType(ex, Exception).InnerException IsNot Nothing Then
            GetTraceLines(CType(ex, Exception).InnerException, report, result)
        End If

        If Not String.IsNullOrWhiteSpace(CType(ex, Exception).StackTrace) Then
            ' Splitting on each newline character separately leaves empty pieces between CR
            ' and LF; the whitespace check below drops them.
            For Each line As String In CType(ex, Exception).StackTrace.Split(CType(Environment.NewLine, Char()))
                If Not String.IsNullOrWhiteSpace(line) Then
                    line = line.Trim()
                    result.Add(line)

                    If report Then
                        ReportInformation(line)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reports module configuration.
    ''' </summary>
    ''' <param name="context">Context.</param>
    ''' <param name="config">Config.</param>
    Public Shared Sub ReportModuleConfiguration(ByVal context As String, ByVal config As ModuleConfiguration)
        StartReportGroup(context)

        ' The items are printed one level deeper than the context heading.
        For Each item As ModuleConfigurationItem In config
            ReportInformation(item.ToString())
        Next

        EndReportGroup()
    End Sub

    ''' <summary>
    ''' Private method that recreates report indent.
    ''' </summary>
    Private Shared Sub RefreshIndent()
        ' The indent is the unit repeated once per level: at level 2 with the default unit of
        ' two spaces it is four spaces. A changed ReportIndent takes effect only at the next
        ' refresh.
        Dim level As Integer = Nothing

        m_currentIndent = String.Empty

        If ReportLevel > 0 Then
            level = ReportLevel

            For counter As Integer = 1 To level
                m_currentIndent &= ReportIndent
            Next
        End If
    End Sub

#End Region

#Region "Debuging"

    ''' <summary>
    ''' Private report debug messages to console state variable.
    ''' </summary>
    Private Shared m_reportDebugMessages As Boolean

    ''' <summary>
    ''' Gets or sets boolean value that indicates if debug message reporting is turned on.
    ''' </summary>
    ''' <value></value>
    Public Shared Property ReportDebugMessages As Boolean
        Get
            Return m_reportDebugMessages
        End Get
        Set(value As Boolean)
            m_reportDebugMessages = value
        End Set
    End Property

#End Region

#Region "Disposable"

    ''' <summary>
    ''' To detect redundant calls.
    ''' </summary>
    Private disposedValue As Boolean

    ''' <summary>
    ''' IDisposable Support
    ''' </summary>
    ''' <param name="disposing">Flag that indicates if disposing.</param>
    Protected Sub Dispose(ByVal disposing As Boolean)
        ' Clearing m_app lets the next Create build a fresh instance. Shared state such as
        ' report level, indent and the file flag is not reset.
        If Not Me.disposedValue Then
            If disposing Then
                m_unitUtility = Nothing
                m_progressManager = Nothing
                m_version = Nothing
                m_streamWriter = Nothing
                m_licenses = Nothing
                m_applicationLicense = Nothing

                m_app = Nothing
            End If
        End If

        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Public dispose implementation.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub

#End Region

#Region "Progress"

    ''' <summary>
    ''' Private progress manager field.
    ''' </summary>
    Private m_progressManager As ProgressManager

    ''' <summary>
    ''' Static progress property.
    ''' </summary>
    ''' <value></value>
    Public Shared ReadOnly Property Progress As ProgressManager
        Get
            Dim app As Application = Create()

            ' The progress manager is created on first access rather than in Create.
            If app.m_progressManager Is Nothing Then
                app.m_progressManager = New ProgressManager
            End If

            Return app.m_progressManager
        End Get
    End Property

#End Region

#Region "Timespan"

    ''' <summary>
    ''' Converts timespan to string.
    ''' </summary>
    ''' <param name="item">Timespan.</param>
    ''' <returns>String.</returns>
    Public Shared Function TimespanToString(ByVal item As System.TimeSpan) As String
        Dim result As String = Nothing
        Dim secondTick As Double = Nothing
        Dim seconds As Double = Nothing

        secondTick = 1000000000.0 / Stopwatch.Frequency

        ' Only the largest non-zero unit and the one below it are shown: 1 day 2 hours 30
        ' minutes gives "1 days 2 hours".
        If item.Days > 0 Then
            result = String.Format("{0} days {1} hours", item.Days, item.Hours)
        ElseIf item.Hours > 0 Then
            result = String.Format("{0} hours {1} minutes", item.Hours, item.Minutes)
        ElseIf item.Minutes > 0 Then
            result = String.Format("{0} minutes {1} seconds", item.Minutes, item.Seconds)
        ElseIf item.Seconds > 0 Then
            result = String.Format("{0} seconds {1} ms", item.Seconds, item.Milliseconds)
        ElseIf item.Milliseconds > 100 Then
            result = String.Format("{0} ms", item.Milliseconds)
        ElseIf item.Milliseconds > 0 Then
            result = String.Format("{0} ms", item.Milliseconds)
        Else
            seconds = item.Ticks / TimeSpan.TicksPerMillisecond

            If seconds > 0 Then
                result = String.Format("{0:0.000} ms", seconds)
            Else
                result = String.Format("{0} ms", seconds)
            End If
        End If

        Return result
    End Function

#End Region

#Region "Strings"

    ''' <summary>
    ''' Hidden-text helper that part 013 calls with a text id. The text is not decoded: a stable
    ''' stand-in made from the id is returned.
    ''' </summary>
    Public Shared Function Translate(ByVal id As Integer) As String
        Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
    End Function

#End Region

#Region "Memory"

    ''' <summary>
    ''' Converts memory size to string.
    ''' </summary>
    ''' <param name="item">Memory size in bytes.</param>
    ''' <returns>String.</returns>
    Public Shared Function MemoryToString(ByVal item As Long) As String
        Dim isNegative As Boolean = item < 0
        Dim result As String = Nothing

        ' Math.Abs throws OverflowException for Long.MinValue.
        item = Math.Abs(item)

        ' Thresholds step by 1000: 1500 gives "1.50 kiB" and -2500000 gives "-2.50 MiB". The
        ' decimal separator follows the current culture.
        If item < 1000 Then
            result = String.Format("{0} B", item)
        ElseIf item < 1000000 Then
            result = (item / 1000).ToString("0.00") + " kiB"
        ElseIf item < 1000000000 Then
            result = (item / 1000000).ToString("0.00") + " MiB"
        Else
            result = (item / 1000000000).ToString("0.00") + " GiB"
        End If

        If isNegative Then
            result = String.Format("-{0}", result)
        End If

        Return result
    End Function

#End Region

#Region "Guids"

    ''' <summary>
    ''' Tries to parse Guid from string.
    ''' </summary>
    ''' <param name="input">String value.</param>
    ''' <param name="output">Guid value.</param>
    ''' <returns>Success.</returns>
    Public Shared Function TryGetGuid(ByVal input As String, ByRef output As Guid) As Boolean
        If String.IsNullOrEmpty(input) Then
            output = Guid.Empty
            Return False
        End If

        ' Only the hyphenated 36-character form passes these checks, so braced or unhyphenated
        ' forms are rejected even where the Guid constructor would accept them.
        If input.Length <> 36 Then
            output = Guid.Empty
            Return False
        End If

        If input.Split("-"c).Length <> 5 Then
            output = Guid.Empty
            Return False
        End If

        Try
            output = New Guid(input)

            Return True
        Catch ex As Exception
            output = Guid.Empty

            Return False
        End Try

    End Function

#End Region

End Class
