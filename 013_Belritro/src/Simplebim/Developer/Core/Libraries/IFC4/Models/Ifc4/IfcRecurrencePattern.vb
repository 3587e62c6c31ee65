' Wraps a data-cube row that describes a recurrence pattern: a type string, three integer settings
' and a list of time periods. The scalar properties map one-to-one onto columns of the wrapped
' row. TimePeriods converts between a list of referenced rows and typed wrappers in both
' directions. The model constructor binds a new instance to the table found under ifcEntityName,
' and the row constructor wraps an existing row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Partial Public Class IfcRecurrencePattern
    Inherits Ifc4Base

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' No base constructor is called explicitly here, so the parameterless base constructor runs
    ''' before the table is looked up.
    ''' </summary>
    Public Sub New(ByVal model As Model)

        'do not set any special properties to the model
        Dim table As Table = model.Tables(ifcEntityName)
        SetTable(table, False)
    End Sub

    Public Property RecurrenceType As String
        Get
            Return GetStringValue(ifcrecurrencepattern_recurrencetype)
        End Get

        Set
            Call SetStringValueIfChanged(ifcrecurrencepattern_recurrencetype, Value)
        End Set
    End Property

    Public Property Position As Nullable(Of Integer)
        Get
            Return GetIntegerValue(ifcrecurrencepattern_position)
        End Get

        Set(ByVal value As Nullable(Of Integer))
            SetIntegerValueIfChanged(ifcrecurrencepattern_position, value)
        End Set
    End Property

    Public Property Interval As Nullable(Of Integer)
        Get
            Return GetIntegerValue(ifcrecurrencepattern_interval)
        End Get

        Set(ByVal value As Nullable(Of Integer))
            SetIntegerValueIfChanged(ifcrecurrencepattern_interval, value)
        End Set
    End Property

    Public Property Occurrences As Nullable(Of Integer)
        Get
            Return GetIntegerValue(ifcrecurrencepattern_occurrences)
        End Get

        Set(ByVal value As Nullable(Of Integer))
            SetIntegerValueIfChanged(ifcrecurrencepattern_occurrences, value)
        End Set
    End Property

    Public Property TimePeriods As List(Of IfcTimePeriod)
        Get

            ' A new list is built on every read, so adding to the returned list leaves the row
            ' unchanged. To change the row, assign the whole list back through the setter.
            Dim list As List(Of IfcTimePeriod) = New List(Of IfcTimePeriod)

            Dim dataCubeRows = GetReferencedRowList(ifcrecurrencepattern_timeperiods)
            ' A Nothing or empty row list gives an empty list, never Nothing.
            If dataCubeRows IsNot Nothing AndAlso dataCubeRows.Count > 0 Then

                For Each row As Row In dataCubeRows
                    Dim wrapper As Ifc4Base = Factory.GetWrapper(row)

                    ' Rows whose wrapper is missing or is not a time period are skipped, so the
                    ' result can be shorter than the stored list. For example, three rows with one
                    ' of another type give two items.
                    If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcTimePeriod Then
                        list.Add(CType(wrapper, IfcTimePeriod))
                    End If
                Next
            End If

            Return list

        End Get

        Set(ByVal value As List(Of IfcTimePeriod))

            ' The setter replaces the stored reference list with the rows of the given items, in
            ' their order. Value and each of its items must be non-Nothing, and an empty list
            ' stores an empty row list.
            Dim rowList As List(Of Row) = New List(Of Row)

            For Each ifcItem In value
                rowList.Add(ifcItem.Row)
            Next

            SetReferencedRowList(ifcrecurrencepattern_timeperiods, rowList)

        End Set
    End Property

End Class
End Namespace
