' Stand-in for the Altalin v5 platform (host program, not in the repository): the extension
' contract, the settings store the host keeps for dialogs, enumerations and units.
Namespace Altalin.v5.Platform.Configuration
    ''' <summary>The host's licence, handed to an extension's Activate.</summary>
    Public Class License
    End Class
End Namespace

Namespace Altalin.v5.Platform.Interfaces
    ''' <summary>An extension the host lists, activates and launches.</summary>
    Public Interface IExtension
        Function Activate(ByRef MainLicense As Altalin.v5.Platform.Configuration.License) As Boolean
        Function Description(Locale As String) As String
        ReadOnly Property DeveloperKey As String
        ReadOnly Property Enabled As Boolean
        ReadOnly Property GUID As String
        ReadOnly Property Icon As Icon
        Function Name(Locale As String) As String
        ReadOnly Property ProductName As String
        Function GetForm(host As Object) As Form
        Sub Launch(ByRef Host As Object)
    End Interface

    ''' <summary>A form that saves and restores its own settings in the host's settings store.</summary>
    Public Interface IWithFormLayoutPersistence
        Sub PersistLayout(ByRef FormGroup As Altalin.v5.Platform.Configuration.Settings.ItemGroup)
        Sub RestoreLayout(ByRef FormGroup As Altalin.v5.Platform.Configuration.Settings.ItemGroup)
    End Interface
End Namespace

Namespace Altalin.v5.Platform.Enumerations
    Public Enum SettingsBlockType
        WindowSizePosition
        FormLayout
        Dialogs
        Layout
    End Enum

    Public Enum UserFlag
        NoFlagSet
        ProcessRequired
        ProcessVerificationRequired
        ProcessCompleted
        Warning
        Excluded
    End Enum

    Public Enum AttributeCategory
        Detail
        Location
    End Enum
End Namespace

Namespace Altalin.v5.Platform.Configuration.Settings
    Public Class BooleanItem
        Public Property Value As Boolean
    End Class

    Public Class StringItem
        Public Property Value As String
    End Class

    ''' <summary>A named group of settings: string and boolean items and child groups.</summary>
    Public Class ItemGroup
        Private ReadOnly _items As New Dictionary(Of String, Object)
        Private ReadOnly _groups As New Dictionary(Of String, ItemGroup)

        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public ReadOnly Property Name As String

        Public Function ContainsItemGroup(name As String) As Boolean
            Return _groups.ContainsKey(name)
        End Function
        Public Function GetItemGroup(name As String) As ItemGroup
            Return _groups(name)
        End Function
        Public Function SetItemGroup(name As String, Optional description As String = "") As ItemGroup
            If Not _groups.ContainsKey(name) Then _groups(name) = New ItemGroup(name)
            Return _groups(name)
        End Function

        Public Function ContainsBooleanItem(key As String) As Boolean
            Return TypeOf Find(key) Is BooleanItem
        End Function
        Public Function GetBooleanItem(key As String) As BooleanItem
            Return DirectCast(_items(key), BooleanItem)
        End Function
        Public Sub SetBooleanItem(key As String, value As Boolean)
            _items(key) = New BooleanItem With {.Value = value}
        End Sub

        Public Function ContainsStringItem(key As String) As Boolean
            Return TypeOf Find(key) Is StringItem
        End Function
        Public Function GetStringItem(key As String) As StringItem
            Return DirectCast(_items(key), StringItem)
        End Function
        Public Sub SetStringItem(key As String, value As String)
            _items(key) = New StringItem With {.Value = value}
        End Sub

        ''' <summary>Removes the item; <paramref name="throwIfMissing"/> makes a missing key an error.</summary>
        Public Sub RemoveItem(key As String, Optional throwIfMissing As Boolean = False)
            If Not _items.Remove(key) AndAlso throwIfMissing Then Throw New KeyNotFoundException(key)
        End Sub

        Private Function Find(key As String) As Object
            Dim v As Object = Nothing
            _items.TryGetValue(key, v)
            Return v
        End Function
    End Class

    ''' <summary>
    ''' The host's settings store for dialogs, kept in memory for the session: a size and a layout
    ''' group per form name. The block types of both host API versions share one store.
    ''' </summary>
    Public NotInheritable Class Helper
        Private Shared ReadOnly Sizes As New Dictionary(Of String, Size)
        Private Shared ReadOnly Layouts As New Dictionary(Of String, ItemGroup)

        Public Shared Sub RestoreFormSize(form As Form, block As Altalin.v5.Platform.Enumerations.SettingsBlockType)
            Dim s As Size
            If Sizes.TryGetValue(form.Name, s) Then form.Size = s
        End Sub

        Public Shared Sub RestoreFormLayout(form As Form, block As Altalin.v5.Platform.Enumerations.SettingsBlockType)
            Dim g As ItemGroup = Nothing
            Dim f = TryCast(form, Altalin.v5.Platform.Interfaces.IWithFormLayoutPersistence)
            If f IsNot Nothing AndAlso Layouts.TryGetValue(form.Name, g) Then f.RestoreLayout(g)
        End Sub

        ''' <summary>Saves the form's size and lets the form write its settings group.</summary>
        Public Shared Sub PersistFormLayout(form As Form)
            Sizes(form.Name) = form.Size
            Dim f = TryCast(form, Altalin.v5.Platform.Interfaces.IWithFormLayoutPersistence)
            If f Is Nothing Then Return
            Dim g As ItemGroup = Nothing
            If Not Layouts.TryGetValue(form.Name, g) Then g = New ItemGroup(form.Name) : Layouts(form.Name) = g
            f.PersistLayout(g)
        End Sub
    End Class
End Namespace

Namespace Altalin.v5.Platform.Utilities
    ''' <summary>A unit of a unit type. In this stand-in a unit's name is its code.</summary>
    Public Class UnitDefinition
        Public Sub New(unitType As String, unitName As String)
            Me.UnitType = unitType
            Me.UnitName = unitName
        End Sub
        Public ReadOnly Property UnitType As String
        Public ReadOnly Property UnitName As String
        Public ReadOnly Property UnitCode As String
            Get
                Return UnitName
            End Get
        End Property
    End Class

    Public NotInheritable Class UnitConverter
        Public Shared Function GetUnitDefinition(unitType As String, unitName As String) As UnitDefinition
            Return New UnitDefinition(unitType, unitName)
        End Function
    End Class

    ''' <summary>A log file that each line is appended to.</summary>
    Public Class clsBWriteLog
        Private _file As String
        Public Sub StartLogWriting(fileName As String)
            _file = fileName
            IO.File.WriteAllText(_file, "")
        End Sub
        Public Sub WriteToLog(text As String)
            IO.File.AppendAllText(_file, text & Environment.NewLine)
        End Sub
    End Class
End Namespace
