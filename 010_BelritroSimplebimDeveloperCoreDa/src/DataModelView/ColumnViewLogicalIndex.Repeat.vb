Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues


Namespace DataModelView
    ''' <summary>
    ''' Índice de valores de columna de tipo LÓGICO
    ''' </summary>
    Public NotInheritable Class ColumnViewLogicalIndex
        Inherits ColumnViewIndex(Of LogicalType)


#Region "Creación y eliminación del índice"
        ''' <summary>
        ''' Constructor de clase
        ''' </summary>
        Friend Sub New(parent As ColumnViewLogicalIndex, rows As RowViewCollection)
            ' The parent must be another logical index, so indexes of different value types cannot
            ' be chained. Both arguments pass unchanged to the base class.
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

            ' The list is rebuilt on every call, so each call yields new LogicalValue objects.
            ' Callers must compare them by value, not by reference.
            Dim values As New List(Of CellValueBase)
            Dim newValue As LogicalValue
            ' This runs after LoadIfNeeded, so the set is read only once loaded. Output order
            ' follows the set's enumeration order, and an empty set yields an empty collection
            ' rather than Nothing.
            For Each Value As LogicalType In Me.OriginalSetOfPossibleValues
                newValue = New LogicalValue(Value)
                values.Add(newValue)
            Next

            ' Callers get a read-only view. The list is local, so nothing else can change it.
            Return values.AsReadOnly
        End Function


        ''' <summary>
        ''' Filas de la vista que contienen el valor indicado dentro del ámbito actual
        ''' </summary>
        ''' <returns>Colección de filas</returns>
        Public Overrides Function GetInScopeRowsForCellValue(item As CellValueBase) As RowViewCollection
            ' Verificar si es preciso cargar la colección
            Me.LoadIfNeeded
            ' Verificar que el elemento recibido es de tipo indicador
            If Not TypeOf item Is LogicalValue Then Return New RowViewCollection

            ' Devolver la colección de elementos
            Return Me.GetInScopeRowsForValue(DirectCast(item, LogicalValue).Value)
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

            ' The loop mirrors the in-scope version but reads the filtered-in set. That set is
            ' valid only after ResolveFilteredInIfNeeded above.
            Dim values As New List(Of CellValueBase)
            Dim newValue As LogicalValue
            For Each Value As LogicalType In Me.FilteredInSetOfPossibleValues
                newValue = New LogicalValue(Value)
                values.Add(newValue)
            Next

            ' The result is a snapshot taken at call time. A later filter change does not alter a
            ' collection already handed out.
            Return values.AsReadOnly
        End Function


        ''' <summary>
        ''' Filas de la vista que contienen el valor indicado y superan el filtro activo
        ''' </summary>
        ''' <returns>Colección de filas</returns>
        Public Overrides Function GetFilteredInRowsForCellValue(item As CellValueBase) As RowViewCollection
            ' Verificar si es preciso cargar la colección
            Me.ResolveFilteredInIfNeeded
            ' Verificar que el elemento recibido es de tipo indicador
            If Not TypeOf item Is LogicalValue Then Return New RowViewCollection

            ' Devolver la colección de elementos
            Return Me.GetFilteredInRowsForValue(DirectCast(item, LogicalValue).Value)
        End Function
#End Region
#End Region


    End Class
End Namespace
