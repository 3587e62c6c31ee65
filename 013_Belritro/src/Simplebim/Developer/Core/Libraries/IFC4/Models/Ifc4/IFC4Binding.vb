' Wraps rows of an IFC4 data-cube model in typed classes, one per entity, so callers read and
' write entity attributes as properties instead of addressing table columns. A wrapper is built
' either over an existing Row or, given a Model, bound to that entity's table looked up by a
' Resource key. String attributes go through GetStringValue and SetStringValueIfChanged keyed by
' per-attribute Resource entries. References go through the referenced-row helpers, and the shared
' factory turns their rows back into wrappers. Constructors taking a Boolean only carry
' construction down the hierarchy without a row, so the most derived Model constructor is the one
' that calls SetTable.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

#Region "STRUCTURE"


    Partial Public MustInherit Class Ifc4Base
        Inherits ModelRowWrapperBase

        ''' <summary>
        ''' Wraps an existing row; the base class keeps it, and it is what setters such as TheActor
        ''' read back through Value.Row.
        ''' </summary>
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Row-less path: IfcActorRole's Model constructor and IfcAddress's Boolean constructor
        ''' reach it implicitly, and it passes nothing to the base class.
        ''' </summary>
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' The IFC4 wrapper factory, for the wrappers that reach it as Me.Factory or Ifc4Base.Factory;
        ''' they call only its Shared members.
        ''' </summary>
        Protected Shared ReadOnly Property Factory As Factory
            Get
                ' Returning Nothing is enough here because the members reached through this
                ' property are Shared, so a call such as Factory.GetWrapper binds to the Shared
                ' member and never dereferences this value.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Factory.GetWrapper, for the wrappers that call it without the class name.
        ''' </summary>
        Protected Shared Function GetWrapper(row As DataCube.DataModel.Row) As Ifc4Base
            ' The result is typed only as Ifc4Base, so callers must test or cast for the concrete
            ' entity, as the Voids getter does with TypeOf.
            Return Factory.GetWrapper(row)
        End Function

    End Class

    Partial Public Class IfcActionRequest
        Inherits IfcControl

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' Selects IfcControl's row-less Boolean constructor, so no base table is bound before
            ' this class's own table is looked up below.
            MyBase.New(True)
            Dim table As Table = model.Tables(Resource.IfcActionRequest)
            ' The table comes from this class's own Resource key, so a new IfcActionRequest lands
            ' in its own table rather than in a base entity's table.
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue(Resource.PredefinedType)
            End Get
            Set
                SetStringValueIfChanged(Resource.PredefinedType, Value)
            End Set
        End Property

        Public Property Status As String
            Get
                Return GetStringValue(Resource.Status)
            End Get
            Set
                SetStringValueIfChanged(Resource.Status, Value)
            End Set
        End Property

        Public Property LongDescription As String
            Get
                Return GetStringValue(Resource.LongDescription)
            End Get
            Set
                SetStringValueIfChanged(Resource.LongDescription, Value)
            End Set
        End Property

    End Class

    Partial Public Class IfcActor
        Inherits IfcObject

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Lets subclasses such as other actor entities skip row binding; the flag is passed on
        ''' unchanged and carries no data.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Resource.IfcActor)
            SetTable(table, False)
        End Sub

        Public Property TheActor As Ifc4Base
            Get
                ' Reads the referenced row and lets the factory choose the wrapper class, so the
                ' returned object may be any entity the reference points to.
                Return Factory.GetWrapper(GetReferencedRow(Resource.TheActor))
            End Get
            Set
                ' Value must not be Nothing because its Row is read; this setter gives no way to
                ' clear the reference.
                SetReferencedRow(Resource.TheActor, Value.Row)
            End Set
        End Property

    End Class

    Partial Public Class IfcActorRole
        Inherits Ifc4Base

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' No MyBase call is written because IfcActorRole derives directly from Ifc4Base, whose
        ''' parameterless constructor runs implicitly before SetTable.
        ''' </summary>
        Public Sub New(model As Model)
            Dim table As Table = model.Tables(Resource.IfcActorRole)
            SetTable(table, False)
        End Sub

        Public Property Role As String
            Get
                Return GetStringValue(Resource.Role)
            End Get
            Set
                SetStringValueIfChanged(Resource.Role, Value)
            End Set
        End Property

        Public Property UserDefinedRole As String
            Get
                Return GetStringValue(Resource.UserDefinedRole)
            End Get
            Set
                SetStringValueIfChanged(Resource.UserDefinedRole, Value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetStringValue(Resource.Description)
            End Get
            Set
                SetStringValueIfChanged(Resource.Description, Value)
            End Set
        End Property

    End Class

    Partial Public Class IfcActuator
        Inherits IfcDistributionControlElement

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Resource.IfcActuator)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue(Resource.PredefinedType)
            End Get
            Set
                SetStringValueIfChanged(Resource.PredefinedType, Value)
            End Set
        End Property

    End Class

    Partial Public Class IfcActuatorType
        Inherits IfcDistributionControlElementType

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Resource.IfcActuatorType)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue(Resource.PredefinedType)
            End Get
            Set
                SetStringValueIfChanged(Resource.PredefinedType, Value)
            End Set
        End Property

    End Class

    Partial Public MustInherit Class IfcAddress
        Inherits Ifc4Base

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The flag is unused and no row is passed, so the implicit call goes to Ifc4Base's
        ''' parameterless constructor and concrete address classes bind their own table.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
        End Sub

        Public Property Purpose As String
            Get
                Return GetStringValue(Resource.Purpose)
            End Get
            Set
                SetStringValueIfChanged(Resource.Purpose, Value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetStringValue(Resource.Description)
            End Get
            Set
                SetStringValueIfChanged(Resource.Description, Value)
            End Set
        End Property

        Public Property UserDefinedPurpose As String
            Get
                Return GetStringValue(Resource.UserDefinedPurpose)
            End Get
            Set
                SetStringValueIfChanged(Resource.UserDefinedPurpose, Value)
            End Set
        End Property

    End Class

    Partial Public Class IfcAdvancedBrep
        Inherits IfcManifoldSolidBrep

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Used by IfcAdvancedBrepWithVoids so that constructing the subclass does not bind
        ''' IfcAdvancedBrep's table first.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Resource.IfcAdvancedBrep)
            SetTable(table, False)
        End Sub

    End Class

    Partial Public Class IfcAdvancedBrepWithVoids
        Inherits IfcAdvancedBrep

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' Goes to IfcAdvancedBrep's protected Boolean constructor, not its Model constructor,
            ' so only the voids table is bound.
            MyBase.New(True)
            Dim table As Table = model.Tables(Resource.IfcAdvancedBrepWithVoids)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Maps the Voids reference list to wrappers and back; reading and writing both go through
        ''' whole lists, never single items.
        ''' </summary>
        Public Property Voids As List(Of IfcClosedShell)
            Get
                ' A new list is built on each read, so adding to or removing from the returned
                ' list changes nothing in the model until it is assigned back through the setter.
                Dim result As New List(Of IfcClosedShell)

                Dim rows As List(Of Row) = GetReferencedRowList(Resource.Voids)

                ' A missing or empty reference list yields an empty list, never Nothing, so
                ' callers can iterate without a null check.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each row As Row In rows
                        Dim wrapper As Ifc4Base = Factory.GetWrapper(row)

                        ' Rows whose wrapper is not an IfcClosedShell are dropped; for example,
                        ' three referenced rows where one wraps another entity give a list of two.
                        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcClosedShell Then
                            result.Add(wrapper)
                        End If
                    Next
                End If

                Return result
            End Get
            Set
                ' Replaces the whole reference list in the order given; Value and each of its
                ' items must be non-Nothing because the loop reads every item's Row.
                Dim rows As New List(Of Row)

                For Each wrapper As IfcClosedShell In Value
                    rows.Add(wrapper.Row)
                Next

                SetReferencedRowList(Resource.Voids, rows)
            End Set
        End Property

    End Class

    Partial Public Class IfcAdvancedFace
        Inherits IfcFaceSurface

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' Chains through IfcFaceSurface's Boolean constructor so that only the IfcAdvancedFace
            ' table is bound.
            MyBase.New(True)
            Dim table As Table = model.Tables(Resource.IfcAdvancedFace)
            SetTable(table, False)
        End Sub
    End Class

    Partial Public Class IfcAirTerminal
        Inherits IfcFlowTerminal

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' Same Model pattern as above: the key is this entity's own, so occurrence and type
            ' classes are bound to separate tables.
            Dim table As Table = model.Tables(Resource.IfcAirTerminal)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                ' The value is handed back as plain text; nothing here checks it against a fixed
                ' set of values.
                Return GetStringValue(Resource.PredefinedType)
            End Get
            Set
                SetStringValueIfChanged(Resource.PredefinedType, Value)
            End Set
        End Property

    End Class

    Partial Public Class IfcAirTerminalBox
        Inherits IfcFlowController

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' Although named like IfcAirTerminal, this class derives from IfcFlowController and is
            ' bound by its own key, so the two share no table.
            Dim table As Table = model.Tables(Resource.IfcAirTerminalBox)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue(Resource.PredefinedType)
            End Get
            Set
                SetStringValueIfChanged(Resource.PredefinedType, Value)
            End Set
        End Property

    End Class

    Partial Public Class IfcAirTerminalBoxType
        Inherits IfcFlowControllerType

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' Type classes such as this one derive from the matching type base class
            ' (IfcFlowControllerType) rather than from the occurrence hierarchy.
            Dim table As Table = model.Tables(Resource.IfcAirTerminalBoxType)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue(Resource.PredefinedType)
            End Get
            Set
                SetStringValueIfChanged(Resource.PredefinedType, Value)
            End Set
        End Property

    End Class

    Partial Public Class IfcAirTerminalType
        Inherits IfcFlowTerminalType

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Resource.IfcAirTerminalType)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue(Resource.PredefinedType)
            End Get
            Set
                ' Whatever string is assigned, Nothing included, is passed straight to
                ' SetStringValueIfChanged without checks.
                SetStringValueIfChanged(Resource.PredefinedType, Value)
            End Set
        End Property

    End Class

    Partial Public Class IfcAirToAirHeatRecovery
        Inherits IfcEnergyConversionDevice

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' Chains through IfcEnergyConversionDevice's Boolean constructor, the same row-less
            ' route the other occurrence classes use.
            Dim table As Table = model.Tables(Resource.IfcAirToAirHeatRecovery)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue(Resource.PredefinedType)
            End Get
            Set
                SetStringValueIfChanged(Resource.PredefinedType, Value)
            End Set
        End Property

    End Class

    Partial Public Class IfcAirToAirHeatRecoveryType
        Inherits IfcEnergyConversionDeviceType

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' Bound by IfcAirToAirHeatRecoveryType's own key, so its PredefinedType is stored
            ' apart from that of the occurrence class above.
            Dim table As Table = model.Tables(Resource.IfcAirToAirHeatRecoveryType)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue(Resource.PredefinedType)
            End Get
            Set
                ' Uses the same PredefinedType Resource key as the occurrence class, but it is
                ' applied to this instance's own table.
                SetStringValueIfChanged(Resource.PredefinedType, Value)
            End Set
        End Property

    End Class

#End Region

End Namespace
