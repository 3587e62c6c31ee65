Option Explicit On
Option Infer Off
Option Strict On
Option Compare Binary

Imports System.Collections.Generic
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization


Namespace DataModel

    ''' <summary>
    ''' Represents a RowGroup property
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")> _
    Public Class RowGroupPropertyDefinition

        ''' <summary>
        ''' Creates a RowGroup property
        ''' </summary>
        ''' <param name="identity">Property identity</param>
        ''' <param name="dataType">Data type</param>
        ''' <param name="aggregationType">Aggregation type</param>
        Friend Sub New(identity As IdentityBase, dataType As Columns.ColumnType, aggregationType As AggregationType)
            Me.Identity = identity
            Me.DataType = dataType
            Me.AggregationType = aggregationType
            ' Zero means no unit; HasUnit and Unit() depend on this.
            Me.UnitType = CType(0, UnitType)
            Me.UnitOverride = Nothing
        End Sub

        ''' <summary>
        ''' Creates a RowGroup property
        ''' </summary>
        ''' <param name="identity">Property identity</param>
        ''' <param name="unitType">Unit type</param>
        ''' <param name="aggregationType">Aggregation type</param>
        Friend Sub New(identity As IdentityBase, unitType As UnitType, aggregationType As AggregationType)
            Me.Identity = identity
            Me.DataType = Columns.ColumnType.MeasureValue
            Me.AggregationType = aggregationType
            Me.UnitType = unitType
            Me.UnitOverride = Nothing
        End Sub

        ''' <summary>
        ''' Creates a RowGroup property
        ''' </summary>
        ''' <param name="identity">Property identity</param>
        ''' <param name="unitOverride">Unit override</param>
        ''' <param name="aggregationType">Aggregation type</param>
        Friend Sub New(identity As IdentityBase, unitOverride As UnitDefinitionBase, aggregationType As AggregationType)
            Me.Identity = identity
            Me.UnitOverride = unitOverride
            ' UnitType comes from the override, so HasUnit is True whenever the override's unit
            ' type is non-zero.
            Me.UnitType = unitOverride.UnitType
            Me.DataType = Columns.ColumnType.MeasureValue
            Me.AggregationType = aggregationType
        End Sub

        ''' <summary>
        ''' Creates a RowGroup property
        ''' </summary>
        ''' <param name="reader">StreamSectionReader where the rowGroupProperty is stored</param>
        ''' <param name="merge">Indicates whether the rowGroupProperty should be merged</param>
        ''' <param name="cube">Cube reference</param>
        Friend Sub New(reader As StreamSectionReader, merge As Boolean, cube As Cube)

            'Read Identity
            Dim identityCount As Integer = reader.ReadInt32()
            Dim idenitityKeyValue As Integer
            Dim sourceKey As String

            ' Every key must be read to keep the stream position right, but only the first one
            ' sets Identity; later keys are skipped. The writer always writes a count of 1.
            For i As Integer = 1 To identityCount
                idenitityKeyValue = reader.ReadInt32()

                If Me.Identity Is Nothing Then
                    If merge Then
                        ' When merging, a stored key value is mapped to the cube's merged key
                        ' before lookup, so keys from the source cube resolve to identities in
                        ' this cube.
                        idenitityKeyValue = cube.GetMergedIdentityKeyValue(idenitityKeyValue)
                    End If

                    Me.Identity = cube.Identities.getByIdentityKeyValue(idenitityKeyValue)
                End If
            Next

            ' These reads must stay in the same order as the writes in AppendToStreamSection:
            ' identity count and keys, data type, aggregation type, unit type, override flag and
            ' symbol, default flag and value.
            Me.DataType = CType(reader.ReadInt32(), Columns.ColumnType)
            Me.AggregationType = CType(reader.ReadInt32(), AggregationType)
            Me.UnitType = CType(reader.ReadInt32(), UnitType)

            'Read UnitOverride
            If reader.ReadBool() Then
                sourceKey = reader.ReadString()

                ' An empty symbol after a True flag leaves UnitOverride as Nothing.
                If Not String.IsNullOrEmpty(sourceKey) Then
                    If Me.UnitType = UnitType.Any Then
                        Me.UnitOverride = New OtherUnit(sourceKey)
                    ElseIf Me.UnitType = UnitType.AcousticPressure Then
                        ' Under AcousticPressure, only the symbol "k" maps to the dB sound
                        ' pressure unit; any other symbol falls through to the general lookup
                        ' below.
                        If sourceKey = "k" Then
                            Me.UnitOverride = New SoundPressureUnit(SoundPressureUnitName.dB)
                        End If
                    End If

                    ' Used for every unit type not handled above, and for an AcousticPressure
                    ' symbol that did not match.
                    If Me.UnitOverride Is Nothing Then
                        Me.UnitOverride = Application.UnitUtility.GetUnitDefinition(sourceKey)
                    End If
                End If
            End If

            'Read DefaultValue
            If reader.ReadBool() Then
                ' The default value is read using the data type and aggregation type read above,
                ' so those reads must come first.
                Me.DefaultValue = CellValueBase.StreamSectionReaderAndIdentities(reader, Me.DataType, Me.AggregationType, cube)
            End If

        End Sub

        ''' <summary>
        ''' Property identity, which clearly distinguishes the GroupingProperty from other ones in Model
        ''' </summary>
        Public ReadOnly Property Identity() As IdentityBase

        ''' <summary>
        ''' Property data type
        ''' </summary>
        Public ReadOnly Property DataType() As Columns.ColumnType

        ''' <summary>
        ''' Returns if the GroupingProperty is numeric
        ''' </summary>
        Public ReadOnly Property IsNumeric() As Boolean
            Get
                Return Me.DataType = Columns.ColumnType.Double _
                    OrElse Me.DataType = Columns.ColumnType.Integer _
                    OrElse Me.DataType = Columns.ColumnType.MeasureValue
            End Get
        End Property

        ''' <summary>
        ''' Reference data type
        ''' </summary>
        Public ReadOnly Property IsReference() As Boolean
            Get
                Return Me.DataType = Columns.ColumnType.Reference _
                    OrElse Me.DataType = Columns.ColumnType.ReferencedBy
            End Get
        End Property

        ''' <summary>
        ''' Aggregation type for repetitive values
        ''' </summary>
        Public ReadOnly Property AggregationType() As AggregationType

        ''' <summary>
        ''' Retrieves whether the GroupProperty is a MeasureValue which has the Unit specified.
        ''' TRUE implies that both MeasureType and Unit are specified.
        ''' </summary>
        Public ReadOnly Property HasUnit As Boolean
            Get
                Return Me.UnitType <> 0
            End Get
        End Property

        ''' <summary>
        ''' The UnitType of the GroupingProperty. Value zero means no Unit is set for the GroupingProperty.
        ''' </summary>
        Public ReadOnly Property UnitType As UnitType

        ''' <summary>
        ''' Retrieves whether the Property has a modified Unit as its output for Unit conversion.
        ''' </summary>
        Public ReadOnly Property HasUnitOverride As Boolean
            Get
                Return Not Me.UnitOverride Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Modified Unit which the property outputs
        ''' </summary>
        Public ReadOnly Property UnitOverride As UnitDefinitionBase

        ''' <summary>
        ''' Gets the Unit Definition used by the Property.
        ''' </summary>
        Public Function Unit(model As Model) As UnitDefinitionBase
            If model Is Nothing Then
                Throw New System.ArgumentException("Model argument cannot be Nothing", "model")
            End If

            ' Checked before the override, so a property whose UnitType is zero returns Nothing
            ' even if an override is set.
            If Not Me.HasUnit Then
                Return Nothing
            End If

            'Return Me.UnitOverride If isset else grab unit definition from model
            If Not Me.UnitOverride Is Nothing Then
                Return Me.UnitOverride
            End If

            Return model.GetUnit(Me.UnitType)

        End Function

        ''' <summary>
        ''' Sets modified Unit which the property outputs
        ''' </summary>
        Friend Sub SetUnitOverride(unitOverride As UnitDefinitionBase)
            ' UnitOverride is read-only, so its backing field is written directly.
            Me._UnitOverride = unitOverride
        End Sub

        ''' <summary>
        ''' Retrieves whether the Property has a default value
        ''' </summary>
        Public ReadOnly Property HasDefaultValue As Boolean
            Get
                Return Not Me.DefaultValue Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Property default value
        ''' </summary>
        Public Property DefaultValue As CellValueBase

        ''' <summary>
        ''' Modifies the units for the MeasureValue and/or all units in the MeasureValueList
        ''' within this property
        ''' </summary>
        Friend Function ModifyUnit(unit As UnitDefinitionBase, model As Model) As Boolean

            If unit Is Nothing Then
                Throw New ArgumentNullException("unit", "Unit argument cannot be Nothing")
            End If

            If Me.DataType <> Columns.ColumnType.MeasureValue Then
                Throw New InvalidOperationException("Unit can be modified only for MeasureValue properties")
            End If

            ' Once an override is set, the property keeps that output unit and later unit changes
            ' are ignored.
            If Me.HasUnitOverride Then
                Return False
            End If

            ' Throws ArgumentException when model is Nothing.
            Dim oldUnit As UnitDefinitionBase = Me.Unit(model)
            Dim value As Double
            Dim convertedValue As Double

            If Not Application.UnitUtility.CanConvertMeasureValue(oldUnit, unit) Then
                'the old unit cannot be converted into the new unit, so the old unit is kept as output
                Me.SetUnitOverride(oldUnit)
                Return False
            End If

            'has default value
            If Me.HasDefaultValue() Then

                ' Only Single and List defaults are converted; a default under any other
                ' aggregation type is left unchanged. UnitType itself is never changed here.
                Select Case Me.AggregationType
                    Case AggregationType.Single
                        'MeasureValue
                        value = DirectCast(Me.DefaultValue, CellValues.MeasureValue).Value
                        convertedValue = Application.UnitUtility.ConvertMeasureValue(value, oldUnit, unit)
                        ' For example, a default of 2.5 converted from metres to millimetres
                        ' becomes a new MeasureValue of 2500.
                        Me.DefaultValue = New CellValues.MeasureValue(convertedValue)

                    Case AggregationType.List
                        'MeasureValueList
                        Dim newMeasureValueList As New CellValues.MeasureValueList

                        'for cycle through all MeasureValues within the collection
                        For Each measureValue As CellValues.MeasureValue In DirectCast(Me.DefaultValue, CellValues.MeasureValueList)
                            value = measureValue.Value
                            convertedValue = Application.UnitUtility.ConvertMeasureValue(value, oldUnit, unit)
                            newMeasureValueList.AddItem(New CellValues.MeasureValue(convertedValue))
                        Next

                        Me.DefaultValue = newMeasureValueList
                End Select

            End If

            Return True

        End Function

        Friend Sub AppendToStreamSection(writer As StreamSectionWriter)

            'write identity
            writer.WriteInt32(1)
            ' Only the key is written; the reader resolves it back to an identity through the
            ' cube.
            writer.WriteInt32(Me.Identity.Key)

            writer.WriteInt32(CType(Me.DataType, Integer))
            writer.WriteInt32(CType(Me.AggregationType, Integer))
            writer.WriteInt32(CType(Me.UnitType, Integer))

            If Me.HasUnitOverride Then
                writer.WriteBool(True)
                ' Only the unit symbol is stored; on read the unit is rebuilt from this symbol
                ' together with UnitType.
                writer.WriteString(Me.UnitOverride.UnitSymbol())
            Else
                'null (1 byte)
                writer.WriteBool(False)
            End If

            If Me.HasDefaultValue Then
                writer.WriteBool(True)
                ' The flag byte must come before the value, because the reader checks it to decide
                ' whether a value follows.
                Me.DefaultValue.AppendToStreamSection(writer, False)
            Else
                'null (1 byte)
                writer.WriteBool(False)
            End If


        End Sub

        ''' <summary>
        ''' Returns a string which should be displayed in the debugger
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                Return String.Format("Identity:{0}, SourceKey:{1}", Me.Identity.Name, Me.Identity.SourceKey)
            End Get
        End Property

    End Class

End Namespace
