' Records the application's event log entries while a template runs, counts their warnings and
' errors, and reports template messages to the application log. It also converts between unit
' names, UnitType values and IFC measure type names. StartListeningToTemplateEvents must run
' before TemplateEvents is read, since the list is created there. StopListeningToTemplateEvents
' leaves the collected list and counts readable. Messages raised by ReportAppError or
' ReportWarning while listening pass through Application's log and are collected here too.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Units

Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Common.Extensions

Partial Public Class TemplateEngine

#Region "Events"

    Private _events As List(Of EventLogItemEventArgs)
    Private _warnings As Integer
    Private _errors As Integer

    ''' <summary>
    ''' Returns a read-only wrapper over the live list, so entries added later while listening still
    ''' show through it.
    ''' </summary>
    Public ReadOnly Property TemplateEvents As ReadOnlyCollection(Of EventLogItemEventArgs)
        Get
            Return _events.AsReadOnly()
        End Get
    End Property

    Public ReadOnly Property TemplateEventWarnings As Integer
        Get
            Return _warnings
        End Get
    End Property

    Public ReadOnly Property TemplateEventErrors As Integer
        Get
            Return _errors
        End Get
    End Property

    ''' <summary>
    ''' Replaces the list and zeroes both counts, so entries from an earlier run are dropped. Each
    ''' call adds one more subscription, and each Stop call removes one.
    ''' </summary>
    Public Sub StartListeningToTemplateEvents()
        _events = New List(Of EventLogItemEventArgs)
        _errors = 0
        _warnings = 0
        AddHandler Application.EventLogItemAdded, AddressOf ApplicationEventLogItemAdded
    End Sub

    ''' <summary>
    ''' Only unsubscribes; the list and counts stay as they were, so the results of the finished run
    ''' can be read afterwards.
    ''' </summary>
    Public Sub StopListeningToTemplateEvents()
        RemoveHandler Application.EventLogItemAdded, AddressOf ApplicationEventLogItemAdded
    End Sub

    ''' <summary>
    ''' Every entry is stored, but only Warning and Error entries are counted, so TemplateEvents can
    ''' hold more items than TemplateEventWarnings plus TemplateEventErrors.
    ''' </summary>
    Private Sub ApplicationEventLogItemAdded(ByVal e As EventLogItemEventArgs)
        _events.Add(e)
        If e.Type = EventLogItemType.Warning Then
            _warnings += 1
        ElseIf e.Type = EventLogItemType.Error Then
            _errors += 1
        End If
    End Sub

    ''' <summary>
    ''' The item's ReportAction chooses the outcome: Fail logs an error, Warning logs a warning, and
    ''' any other action logs nothing. When the item has a source address, it is appended in
    ''' brackets, so message "x" with address A becomes "x [A]".
    ''' </summary>
    Private Shared Sub ReportAppError(ByVal msg As String, ByVal item As TemplateItem.TemplateItemBase)
        Dim action As ReportActionType = item.ReportAction
        If action = ReportActionType.Fail Then
            If item.HasSourceAddress Then
                Application.ReportError(String.Format("{0} [{1}]", msg, item.SourceAddress))
            Else
                Application.ReportError(msg)
            End If
        ElseIf action = ReportActionType.Warning Then
            If item.HasSourceAddress Then
                Application.ReportWarning(String.Format("{0} [{1}]", msg, item.SourceAddress))
            Else
                Application.ReportWarning(msg)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports a warning whatever the item's report action, with the item's source address as
    ''' ReportAppError writes it.
    ''' </summary>
    Private Shared Sub ReportWarning(ByVal msg As String, ByVal item As TemplateItem.TemplateItemBase)
        If item.HasSourceAddress Then msg = String.Format("{0} [{1}]", msg, item.SourceAddress)
        Application.ReportWarning(msg)
    End Sub

    ''' <summary>
    ''' Written from the callers: no template or comment shows a reference syntax for keys and
    ''' names, so they are taken as written.
    ''' </summary>
    Private Shared Function ResolveReference(ByVal text As String) As String
        Return text
    End Function

#End Region

    ''' <summary>
    ''' Null or empty input gives Unknown before any string call is made.
    ''' </summary>
    Friend Shared Function GetUnitTypeFromString(ByVal name As String) As UnitType
        If String.IsNullOrEmpty(name) Then
            Return UnitType.Unknown
        End If

        ' Matching ignores case and plain spaces, so "Length Measure" becomes "lengthmeasure" and
        ' gives Length. Other separators are kept, so "length_measure" falls to Unknown.
        Select Case name.ToLower.Replace(" ", "")
            Case "count", "countmeasure"
                Return UnitType.Count
            Case "other", "othermeasure"
                Return UnitType.Other
            Case "length", "lengthmeasure"
                Return UnitType.Length
            Case "area", "areameasure"
                Return UnitType.Area
            Case "volume", "volumemeasure"
                Return UnitType.Volume
            Case "mass", "massmeasure"
                Return UnitType.Mass
            Case "angle", "anglemeasure"
                Return UnitType.Angle
            Case "temperature", "temperaturemeasure"
                Return UnitType.Temperature
            Case "time", "timemeasure"
                Return UnitType.Time
            Case "power", "powermeasure"
                Return UnitType.Power
            Case "thermaltransmittance", "thermaltransmittancemeasure"
                Return UnitType.ThermalTransmittance
            Case "volumetricflowrate", "volumetricflowratemeasure"
                Return UnitType.VolumetricFlowRate
            Case "pressure", "pressuremeasure"
                Return UnitType.Pressure
            Case "linearvelocity", "linearvelocitymeasure"
                Return UnitType.LinearVelocity
            Case "soundpressure", "soundpressuremeasure"
                Return UnitType.SoundPressure
            Case "electriccurrent", "electriccurrentmeasure"
                Return UnitType.ElectricCurrent
            Case "force", "forcemeasure"
                Return UnitType.Force
            ' The name "monetary" maps to the Monetary unit type.
            Case "monetary", "monetarymeasure"
                Return UnitType.Monetary
            ' Any unrecognised name, including "unknown" itself, gives Unknown rather than raising
            ' an error.
            Case Else
                Return UnitType.Unknown
        End Select
    End Function

    ''' <summary>
    ''' The text of a description or link cell of the Info sheet, without surrounding spaces.
    ''' </summary>
    Friend Shared Function GetDescriptionValueFromExcelValue(ByVal value As String) As String
        ' A null cell value becomes an empty string, so callers never get Nothing back.
        Return If(value, String.Empty).Trim()
    End Function

    ''' <summary>
    ''' On failure the ByRef value keeps whatever the caller passed in, so callers should check the
    ''' Boolean result before using it.
    ''' </summary>
    Friend Shared Function TryGetDouble(ByVal text As String, ByRef value As Double) As Boolean
        Dim parsed = ParseNullableDouble(text, Nothing)
        If parsed.HasValue Then value = parsed.Value
        Return parsed.HasValue
    End Function

    ''' <summary>
    ''' Maps each named UnitType to its IFC measure type name; for example, Length gives
    ''' "IfcLengthMeasure". Together with GetUnitTypeFromString, the name "length" leads to that
    ''' same IFC name.
    ''' </summary>
    Friend Shared Function GetIfcClassFromUnitType(ByVal unit As UnitType) As String
        Select Case unit
            Case UnitType.Count
                Return "IfcCountMeasure"
            Case UnitType.Other
                ' The Other unit type has no measure of its own here and uses the plain IFC real
                ' type.
                Return "IfcReal"
            Case UnitType.Length
                Return "IfcLengthMeasure"
            Case UnitType.Area
                Return "IfcAreaMeasure"
            Case UnitType.Volume
                Return "IfcVolumeMeasure"
            Case UnitType.Mass
                Return "IfcMassMeasure"
            Case UnitType.Angle
                Return "IfcPlaneAngleMeasure"
            Case UnitType.Temperature
                Return "IfcThermodynamicTemperatureMeasure"
            Case UnitType.Time
                Return "IfcTimeMeasure"
            Case UnitType.Power
                Return "IfcPowerMeasure"
            Case UnitType.ThermalTransmittance
                Return "IfcThermalTransmittanceMeasure"
            Case UnitType.VolumetricFlowRate
                Return "IfcVolumetricFlowRateMeasure"
            Case UnitType.Pressure
                Return "IfcPressureMeasure"
            Case UnitType.LinearVelocity
                Return "IfcLinearVelocityMeasure"
            Case UnitType.SoundPressure
                Return "IfcSoundPressureMeasure"
            Case UnitType.ElectricCurrent
                Return "IfcElectricCurrentMeasure"
            Case UnitType.Force
                Return "IfcForceMeasure"
            Case UnitType.Monetary
                Return "IfcMonetaryMeasure"
            ' Unknown and any unlisted value give an empty string, so callers can test for an
            ' empty result instead of catching an error.
            Case Else
                Return String.Empty
        End Select
    End Function

End Class
