Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues


Namespace DataModelView
    ''' <summary>
    ''' Índice de valores de columna de tipo NÚMERO ENTERO
    ''' </summary>
    Public NotInheritable Class ColumnViewIntegerIndex
        Inherits ColumnViewIndex(Of Integer)


#Region "Creación y eliminación del índice"
        ''' <summary>
        ''' Constructor de clase
        ''' </summary>
        Friend Sub New(parent As ColumnViewIntegerIndex, rows As RowViewCollection)
            ' The parent is typed as the same integer index, so only an index of this value type
            ' can sit above this one. Both arguments go straight to the base class.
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

            ' A fresh list is built on every call, so callers get new IntegerValue objects each
            ' time and must compare by value, not by reference.
            Dim values As New List(Of CellValueBase)
            Dim newValue As IntegerValue
            ' This is read only after LoadIfNeeded above. The output keeps the set's enumeration
            ' order, and an empty set gives an empty collection, never Nothing.
            For Each Value As Integer In Me.OriginalSetOfPossibleValues
                newValue = New IntegerValue(Value)
                values.Add(newValue)
            Next

            ' The read-only wrapper stops callers from adding or removing values. The list is
            ' local, so nothing else holds it.
            Return values.AsReadOnly
        End Function


        ''' <summary>
        ''' Filas de la vista que contienen el valor indicado dentro del ámbito actual
        ''' </summary>
        ''' <returns>Colección de filas</returns>
        Public Overrides Function GetInScopeRowsForCellValue(item As CellValueBase) As RowViewCollection
            ' Verificar si es preciso cargar la colección
            Me.LoadIfNeeded
            ' Verificar que el elemento recibido es de tipo número entero
            If Not TypeOf item Is IntegerValue Then Return New RowViewCollection

            ' Devolver la colección de elementos
            Return Me.GetInScopeRowsForValue(DirectCast(item, IntegerValue).Value)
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

            ' This has the same shape as the in-scope list but is fed from the filtered-in set.
            ' ResolveFilteredInIfNeeded must have prepared that set first.
            Dim values As New List(Of CellValueBase)
            Dim newValue As IntegerValue
            For Each Value As Integer In Me.FilteredInSetOfPossibleValues
                newValue = New IntegerValue(Value)
                values.Add(newValue)
            Next

            ' Each call returns a new wrapper over new IntegerValue objects, so an earlier result
            ' is not refreshed when the filter changes.
            Return values.AsReadOnly
        End Function


        ''' <summary>
        ''' Filas de la vista que contienen el valor indicado y superan el filtro activo
        ''' </summary>
        ''' <returns>Colección de filas</returns>
        Public Overrides Function GetFilteredInRowsForCellValue(item As CellValueBase) As RowViewCollection
            ' Verificar si es preciso cargar la colección
            Me.ResolveFilteredInIfNeeded
            ' Verificar que el elemento recibido es de tipo número entero
            If Not TypeOf item Is IntegerValue Then Return New RowViewCollection

            ' Devolver la colección de elementos
            Return Me.GetFilteredInRowsForValue(DirectCast(item, IntegerValue).Value)
        End Function
#End Region
#End Region


    End Class
End Namespace
