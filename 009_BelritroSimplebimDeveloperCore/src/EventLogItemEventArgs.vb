Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Runtime.CompilerServices

''' <summary>
''' Enthält die Daten zum Eintrag in das Ereignis-Protokoll.
''' </summary>
' ReSharper disable once UnusedType.Global
<DebuggerDisplay("{Type} | {Level} | {Message}")>
Public NotInheritable Class EventLogItemEventArgs
    Inherits EventArgs

    Public Sub New(ByVal type As EventLogItemType, ByVal level As Integer, ByVal message As String)
        Me.Type = type
        Me.Level = level
        Me.Message = message
    End Sub

#Region " Properties "

    ''' <summary>
    ''' Gibt an, um welchen Eintrags-Typ es sich handelt.
    ''' </summary>
    Public ReadOnly Property Type As EventLogItemType

    ''' <summary>
    ''' Gibt die Ebene des Eintrags.
    ''' </summary>
    Public ReadOnly Property Level As Integer

    ''' <summary>
    ''' Gibt die Protokollierungs-Meldung.
    ''' </summary>
    Public ReadOnly Property Message As String

#End Region

End Class
