Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues


Namespace DataModelView
    ''' <summary>
    ''' Índice de valores de columna de tipo MEDIDA
    ''' </summary>
    Public NotInheritable Class ColumnViewMeasureValueIndex
        Inherits ColumnViewIndex(Of Double)


#Region "Creación y eliminación del índice"
        ''' <summary>
        ''' Constructor de clase
        ''' </summary>
        Friend Sub New(parent As ColumnViewMeasureValueIndex, rows As RowViewCollection)
            ' The parent is typed as a measure index, so only an index of the same value type can
            ' be the parent. Both arguments go unchanged to the base class.
            MyBase.New(parent, rows)
        End Sub
#End Region


#Region "Acceso a los datos del índice"
#Region "Selección original"
        ''' <summary>
        ''' Elementos del modelo de datos que aparecen en el ámbito actual de la vista
        ''' </summary>
        ''' <returns>Colección de valores de casilla</returns>
        Public Overrides Function GetInScopeCellValues() As ObjectModel.ReadOnlyCollection(Of CellValueBase)
            ' Verificar si es preciso cargar la colección
            Me.LoadIfNeeded

            ' A new list and new MeasureValue objects are made on every call, so results from two
            ' calls are equal by value only, never by reference.
            Dim values As New List(Of CellValueBase)
            Dim newValue As MeasureValue
            ' This is read after LoadIfNeeded. Each Double in the set becomes one MeasureValue in
            ' the same order, and an empty set gives an empty collection, not Nothing.
            For Each Value As Double In Me.OriginalSetOfPossibleValues
                ' Only the bare number is passed in.
                newValue = New MeasureValue(Value)
                values.Add(newValue)
            Next

            ' The read-only wrapper keeps callers from changing the returned values. The list is
            ' local and held nowhere else.
            Return values.AsReadOnly
        End Function


        ''' <summary>
        ''' Filas de la vista que contienen el valor indicado dentro del ámbito actual
        ''' </summary>
        ''' <returns>Colección de filas</returns>
        Public Overrides Function GetInScopeRowsForCellValue(item As CellValueBase) As RowViewCollection
            ' Verificar si es preciso cargar la colección
            Me.LoadIfNeeded
            ' Verificar que el elemento recibido es de tipo medida
            If Not TypeOf item Is MeasureValue Then Return New RowViewCollection

            ' Devolver la colección de elementos
            Return Me.GetInScopeRowsForValue(DirectCast(item, MeasureValue).Value)
        End Function
#End Region

#Region "Selección actividad"
        ''' <summary>
        ''' Elementos del modelo de datos que superan el filtro activo de la vista
        ''' </summary>
        ''' <returns>Colección de valores de casilla</returns>
        Public Overrides Function GetFilteredInCellValues() As ObjectModel.ReadOnlyCollection(Of CellValueBase)
            ' Verificar si es preciso cargar la colección
            Me.ResolveFilteredInIfNeeded

            ' The filtered-in set read below is only valid once ResolveFilteredInIfNeeded has run
            ' above.
            Dim values As New List(Of CellValueBase)

            Dim newValue As MeasureValue
            For Each Value As Double In Me.FilteredInSetOfPossibleValues
                newValue = New MeasureValue(Value)
                values.Add(newValue)
            Next

            ' The returned collection is a snapshot. It does not follow later changes to the
            ' active filter.
            Return values.AsReadOnly
        End Function


        ''' <summary>
        ''' Filas de la vista que contienen el valor indicado y superan el filtro activo
        ''' </summary>
        ''' <returns>Colección de filas</returns>
        Public Overrides Function GetFilteredInRowsForCellValue(item As CellValueBase) As RowViewCollection
            ' Verificar si es preciso cargar la colección
            Me.ResolveFilteredInIfNeeded
            ' Verificar que el elemento recibido es de tipo medida
            If Not TypeOf item Is MeasureValue Then Return New RowViewCollection

            ' Devolver la colección de elementos
            Return Me.GetFilteredInRowsForValue(DirectCast(item, MeasureValue).Value)
        End Function
#End Region
#End Region


    End Class
End Namespace
