' Stand-in for the control vendor's in-memory data source (Infragistics.Win.UltraWinDataSource): a
' band of typed columns and a bindable list of rows, which Windows Forms binding (the grid's
' DataGridView) reads through the columns' property descriptors.
Namespace Infragistics.Win.UltraWinDataSource
    Public Class UltraDataColumn
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Property Key As String
        Public Property DataType As Type = GetType(String)
        Public Property DefaultValue As Object
        Public Property [ReadOnly] As DefaultableBoolean
        Public Property Tag As Object
    End Class

    Public Class UltraDataColumnsCollection
        Inherits KeyedItems(Of UltraDataColumn)
        Public Sub New()
            MyBase.New(Function(x) x.Key)
        End Sub
        Public Overloads Function Add(key As String, Optional dataType As Type = Nothing) As UltraDataColumn
            Dim c As New UltraDataColumn(key) With {.DataType = If(dataType, GetType(String))}
            Add(c)
            Return c
        End Function
    End Class

    Public Class UltraDataBand
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Property Key As String
        Public ReadOnly Property Columns As New UltraDataColumnsCollection
        Public ReadOnly Property ChildBands As New List(Of UltraDataBand)
    End Class

    Public Class UltraDataRow
        Friend ReadOnly Band As UltraDataBand
        Friend Owner As UltraDataRowsCollection
        Private ReadOnly _values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _children As New Dictionary(Of String, UltraDataRowsCollection)(StringComparer.OrdinalIgnoreCase)
        Friend Sub New(band As UltraDataBand)
            Me.Band = band
        End Sub
        Public Property Tag As Object
        Public ReadOnly Property Index As Integer
            Get
                Return If(Owner Is Nothing, -1, Owner.IndexOf(Me))
            End Get
        End Property
        Default Public Property Item(key As String) As Object
            Get
                Dim v As Object = Nothing
                If _values.TryGetValue(key, v) Then Return v
                Return If(Band.Columns.Exists(key), Band.Columns(key).DefaultValue, Nothing)
            End Get
            Set(v As Object)
                _values(key) = v
                If Owner IsNot Nothing AndAlso Index >= 0 Then Owner.ResetItem(Index)
            End Set
        End Property
        Default Public Property Item(index As Integer) As Object
            Get
                Return Me(Band.Columns(index).Key)
            End Get
            Set(v As Object)
                Me(Band.Columns(index).Key) = v
            End Set
        End Property
        Public Function GetCellValue(key As String) As Object
            Return Me(key)
        End Function
        Public Sub SetCellValue(key As String, value As Object)
            Me(key) = value
        End Sub
        ''' <summary>The rows of the child band <paramref name="key"/> under this row.</summary>
        Public Function GetChildRows(key As String) As UltraDataRowsCollection
            Dim r As UltraDataRowsCollection = Nothing
            If Not _children.TryGetValue(key, r) Then
                Dim b = Band.ChildBands.FirstOrDefault(Function(c) c.Key = key)
                If b Is Nothing Then b = New UltraDataBand(key) : Band.ChildBands.Add(b)
                r = New UltraDataRowsCollection(b)
                _children(key) = r
            End If
            Return r
        End Function
    End Class

    Public Class UltraDataRowsCollection
        Inherits BindingList(Of UltraDataRow)
        Implements ITypedList
        Friend ReadOnly Band As UltraDataBand
        Friend Sub New(band As UltraDataBand)
            Me.Band = band
        End Sub
        Public Overloads Function Add() As UltraDataRow
            Dim r As New UltraDataRow(Band)
            Add(r)
            Return r
        End Function
        Public Overloads Function Add(values As Object()) As UltraDataRow
            Dim r As New UltraDataRow(Band)
            For i = 0 To Math.Min(values.Length, Band.Columns.Count) - 1
                r(Band.Columns(i).Key) = values(i)
            Next
            Add(r)
            Return r
        End Function
        Protected Overrides Sub InsertItem(index As Integer, item As UltraDataRow)
            item.Owner = Me
            MyBase.InsertItem(index, item)
        End Sub
        Public Function GetItemProperties(listAccessors As PropertyDescriptor()) As PropertyDescriptorCollection Implements ITypedList.GetItemProperties
            ' Only the band's own columns are described here, so a bound grid sees a flat list
            ' with no child-band rows. UltraDataSource offers its child bands to the grid as
            ' related lists.
            Return New PropertyDescriptorCollection(Band.Columns.Select(Function(c) CType(New ColumnDescriptor(c), PropertyDescriptor)).ToArray())
        End Function
        Public Function GetListName(listAccessors As PropertyDescriptor()) As String Implements ITypedList.GetListName
            Return Band.Key
        End Function
    End Class

    Friend Class ColumnDescriptor
        Inherits PropertyDescriptor
        Private ReadOnly _c As UltraDataColumn
        Public Sub New(c As UltraDataColumn)
            MyBase.New(c.Key, Nothing)
            _c = c
        End Sub
        Public Overrides ReadOnly Property ComponentType As Type = GetType(UltraDataRow)
        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return _c.[ReadOnly] = DefaultableBoolean.True
            End Get
        End Property
        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return _c.DataType
            End Get
        End Property
        Public Overrides Function GetValue(component As Object) As Object
            Return DirectCast(component, UltraDataRow)(_c.Key)
        End Function
        Public Overrides Sub SetValue(component As Object, value As Object)
            DirectCast(component, UltraDataRow)(_c.Key) = value
        End Sub
        Public Overrides Function CanResetValue(component As Object) As Boolean
            Return False
        End Function
        Public Overrides Sub ResetValue(component As Object)
        End Sub
        Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
            Return False
        End Function
    End Class

    Public Class UltraDataSource
        Inherits Component
        Implements IListSource, ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Sub New()
            Band = New UltraDataBand("Band 0")
            Rows = New UltraDataRowsCollection(Band)
        End Sub
        Public Sub New(container As IContainer)
            Me.New()
            container?.Add(Me)
        End Sub
        Public ReadOnly Property Band As UltraDataBand
        Public ReadOnly Property Rows As UltraDataRowsCollection
        Public ReadOnly Property ContainsListCollection As Boolean Implements IListSource.ContainsListCollection
            Get
                Return False
            End Get
        End Property
        Public Function GetList() As IList Implements IListSource.GetList
            Return Rows
        End Function
    End Class
End Namespace
