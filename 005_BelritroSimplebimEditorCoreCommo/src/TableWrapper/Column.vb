Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Editor.Core.Common.Helpers
Imports Belritro.Simplebim.Editor.Core.Common.My.Resources

Namespace TableWrapper
    ''' <summary>
    ''' The unified column wrapper, used by collections
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class Column
        Implements IDisposable
        Implements IEquatable(Of Column)
        ''' <summary>
        ''' Used in case colum represents a column which exists in the table view
        ''' </summary>
        ''' <remarks></remarks>
        Private _tableColumn As ColumnView

        ''' <summary>
        ''' Used in case column represents a group property (e.g. start a grouped view)
        ''' </summary>
        ''' <remarks></remarks>
        Private _groupPropertyDefinition As RowGroupPropertyDefinition

        ''' <summary>
        ''' Used in case column represents a special column (not present in model)
        ''' </summary>
        ''' <remarks></remarks>
        Private _special As Common.TableWrapper.ColumnWrapperSpecialColumn

        ''' <summary>
        ''' Used in case column represents a special column (not present in model)
        ''' </summary>
        ''' <remarks></remarks>
        Private _specialIdentity As IdentityBase

        ''' <summary>
        ''' Used in case column represents a group column (e.g. default grouped view - empty column is a group column)
        ''' </summary>
        ''' <remarks></remarks>
        Private _groupColumn As RowViewGroupColumn

        ''' <summary>
        ''' Identity of placeholder.
        ''' </summary>
        ''' <remarks></remarks>
        Private _placeholderIdentity As IdentityBase

        ''' <summary>
        ''' ModelView containing also this column.
        ''' </summary>
        ''' <remarks></remarks>
        Private _modelView As DataModelView.ModelView

        ''' <summary>
        ''' These names replace the default captions only for the GroupName and GroupRowCount
        ''' special columns, and only when no other source supplies a name.
        ''' </summary>
        Private _groupNameColumnNameOverride As String
        Private _groupCountColumnNameOverride As String

        ''' <summary>
        ''' Value distribution behind.
        ''' </summary>
        ''' <remarks></remarks>
        Private _valueDistribution As ValueDistributionType

        ''' <summary>
        ''' Creates new instance for grouped view - empty column which is used for placeholder
        ''' </summary>
        ''' <param name="groupColumn"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal tableColumn As ColumnView)
            _special = Common.TableWrapper.ColumnWrapperSpecialColumn.None
            _tableColumn = tableColumn
            _modelView = tableColumn.Table.ModelView
        End Sub

        Public Sub New(ByVal definition As RowGroupPropertyDefinition, ByVal modelView As DataModelView.ModelView)
            _special = Common.TableWrapper.ColumnWrapperSpecialColumn.None
            _groupPropertyDefinition = definition
            _modelView = modelView
        End Sub

        Public Sub New(ByVal special As Common.TableWrapper.ColumnWrapperSpecialColumn, ByVal modelView As DataModelView.ModelView)
            _special = special
            _modelView = modelView
        End Sub

        Public Sub New(ByVal groupColumn As RowViewGroupColumn)

            ' The constructor sets up a group column wrapper with no special kind and no
            ' placeholder.
            _special = Common.TableWrapper.ColumnWrapperSpecialColumn.None
            _placeholderIdentity = Nothing
            CheckDisposed()

            _tableColumn = Nothing
            _groupPropertyDefinition = Nothing
            _groupColumn = groupColumn

            ' groupColumn must not be Nothing; its ModelView becomes the view used for Model, unit
            ' lookup and re-resolving table columns.
            _modelView = groupColumn.ModelView
        End Sub

        ''' <summary>
        ''' Gets associated Model.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Model As Model
            Get
                CheckDisposed()
                Return _modelView.Model
            End Get
        End Property

        ''' <summary>
        ''' Gets associated ModelView.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property ModelView As DataModelView.ModelView
            Get
                CheckDisposed()
                Return _modelView
            End Get
        End Property

        ''' <summary>
        ''' Gets value indicating whether column represents something which does not exist.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsPlaceholder As Boolean
            Get
                CheckDisposed()
                Return _placeholderIdentity IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets associated Identity of column, if any.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property PlaceholderIdentity As IdentityBase
            Get
                CheckDisposed()
                Return _placeholderIdentity
            End Get
        End Property

        ''' <summary>
        ''' Gets value indicating whether column is special (DO NOT EXIST yet to represent an empty identity).
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsSpecial As Boolean
            Get
                CheckDisposed()
                ' The enum is converted to Boolean, so any value with a nonzero underlying number
                ' counts as special.
                Return _special
            End Get
        End Property

        ''' <summary>
        ''' Gets associated special, if any.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property [Special] As ColumnWrapperSpecialColumn
            Get
                CheckDisposed()
                Return _special
            End Get
        End Property

        ''' <summary>
        ''' Gets value indicating whether column is table column
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property HasTableColumn As Boolean
            Get
                CheckDisposed()
                ' This goes through TableColumn rather than the field, so a disposed column is
                ' re-resolved or cleared before the answer is given.
                Return TableColumn IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets associated table column, if any.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property TableColumn As ColumnView
            Get
                CheckDisposed()
                If _tableColumn IsNot Nothing Then
                    If _tableColumn.IsDisposed Then
                        ' The cached ColumnView may have been disposed while the model view
                        ' rebuilt its columns. If so, a column with the same key is looked up in
                        ' the current scope. If none is found, the reference is dropped and this
                        ' wrapper falls through to the next kind of column in every getter.
                        If Not ModelView.TryGetInScopeColumn(_tableColumn.Key, _tableColumn) Then
                            _tableColumn = Nothing
                        End If
                    End If
                End If

                Return _tableColumn
            End Get
        End Property

        ''' <summary>
        ''' Gets value indicating whether column is group column
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property HasGroupColumn As Boolean
            Get
                CheckDisposed()
                Return _groupColumn IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets associated group column, if any.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property GroupColumn As RowViewGroupColumn
            Get
                CheckDisposed()
                Return _groupColumn
            End Get
        End Property

        ''' <summary>
        ''' Gets value indicating whether column is group property column
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property HasGroupPropertyDefinition As Boolean
            Get
                CheckDisposed()
                Return _groupPropertyDefinition IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets associated group property, if any.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property GroupPropertyDefinition As RowGroupPropertyDefinition
            Get
                CheckDisposed()
                Return _groupPropertyDefinition
            End Get
        End Property

        ''' <summary>
        ''' Gets logical name of column, primarily used for columns presented to user as information.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Name As String
            Get
                CheckDisposed()
                ' The precedence is table column, group property, group column, placeholder, then
                ' special. Key, Identity, DataType and the other getters follow the same order, so
                ' a wrapper always reports the same kind of column.
                If HasTableColumn Then
                    Return TableColumn.Name
                ElseIf HasGroupPropertyDefinition Then
                    Return _groupPropertyDefinition.Identity.Name
                ElseIf HasGroupColumn Then
                    Return _groupColumn.Name
                Else
                    If IsPlaceholder Then
                        Return _placeholderIdentity.Name
                    Else
                        Select Case [Special]
                            Case ColumnWrapperSpecialColumn.GroupName
                                ' A whitespace-only override is ignored and the resource text is
                                ' used instead.
                                If String.IsNullOrWhiteSpace(_groupNameColumnNameOverride) = False Then
                                    Return _groupNameColumnNameOverride
                                End If
                                Return GroupPropertyGroupName
                            Case ColumnWrapperSpecialColumn.GroupCategory
                                Return GroupPropertyGroupCategory
                            Case ColumnWrapperSpecialColumn.GroupRowCount
                                If String.IsNullOrWhiteSpace(_groupCountColumnNameOverride) = False Then
                                    Return _groupCountColumnNameOverride
                                End If
                                Return GroupPropertyGroupObjectCount
                            Case Else
                                Return GroupPropertyInvalid
                        End Select
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets verbose description of column.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Description As String
            Get
                CheckDisposed()
                ' Non-special columns take their text from Identity.
                If IsSpecial Then
                    Select Case Special
                        Case ColumnWrapperSpecialColumn.GroupName
                            Return "GroupName"
                        Case ColumnWrapperSpecialColumn.GroupCategory
                            Return "GroupCategory"
                        Case ColumnWrapperSpecialColumn.GroupRowCount
                            ' GroupRowCount reuses its display name resource here, while the other
                            ' special kinds return fixed text.
                            Return GroupPropertyGroupObjectCount
                        Case Else
                            Return "Unknown Special Column"
                    End Select
                Else
                    Return Identity.Description
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets get for table column.
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetKeyForTableColumn(ByVal item As ColumnView) As String
            Return item.Key.ToString
        End Function

        ''' <summary>
        ''' Gets key for group property column.
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetKeyForGroupProperty(ByVal item As RowGroupPropertyDefinition) As String
            Return item.Identity.Key.ToString
        End Function

        ''' <summary>
        ''' Gets key for group column.
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetKeyForGroupColumn(ByVal item As RowViewGroupColumn) As String
            Return item.Identity.Key.ToString
        End Function

        ''' <summary>
        ''' Gets key for identity column.
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetKeyForIdentity(ByVal item As IdentityBase) As String
            Return item.Key.ToString
        End Function

        ''' <summary>
        ''' Gets key for special column.
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetKeyForSpecialColumn(ByVal item As ColumnWrapperSpecialColumn) As String
            ' The key is the enum's underlying number as text, for example a value of 2 gives "2",
            ' so renumbering the enum changes the keys of special columns.
            Return CInt(item).ToString
        End Function

        ''' <summary>
        ''' Gets key of column.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Key As String
            Get
                CheckDisposed()
                If HasTableColumn Then
                    Return GetKeyForTableColumn(TableColumn)
                ElseIf HasGroupPropertyDefinition Then
                    Return GetKeyForGroupProperty(_groupPropertyDefinition)
                ElseIf HasGroupColumn Then
                    Return GetKeyForGroupColumn(_groupColumn)
                ElseIf IsPlaceholder Then
                    Return GetKeyForIdentity(_placeholderIdentity)
                Else
                    Return GetKeyForSpecialColumn([Special])
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets data type of column.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property DataType As ColumnType
            Get
                CheckDisposed()
                If HasTableColumn Then
                    Return TableColumn.ColumnType
                End If

                If HasGroupPropertyDefinition Then
                    Return _groupPropertyDefinition.DataType
                ElseIf HasGroupColumn Then
                    Return _groupColumn.ColumnType
                Else
                    ' A placeholder has no backing definition, so it is shown as an attribute.
                    If IsPlaceholder Then
                        Return ColumnType.Unknown
                    Else
                        Select Case [Special]
                            ' The row count special column is the only special kind that is
                            ' numeric.
                            Case ColumnWrapperSpecialColumn.GroupRowCount
                                Return ColumnType.Integer
                            Case Else
                                Return ColumnType.Unknown
                        End Select
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets data type of column as a display string.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property DataTypeAsDisplayString As String
            Get
                ' Only measure values with a unit carry a unit type into the display string; every
                ' other column is formatted with UnitType.None.
                If DataType = ColumnType.MeasureValue AndAlso Unit IsNot Nothing Then
                    Return ColumnHelper.GetDataTypeForColumnType(DataType, Unit.UnitType)
                End If

                Return ColumnHelper.GetDataTypeForColumnType(DataType, UnitType.None)
            End Get
        End Property

        ''' <summary>
        ''' Gets aggregation type of column.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property AggregationType As AggregationType
            Get
                CheckDisposed()
                If HasTableColumn Then
                    Return TableColumn.AggregationType
                End If

                If HasGroupPropertyDefinition Then
                    Return _groupPropertyDefinition.AggregationType
                ElseIf HasGroupColumn Then
                    Return _groupColumn.AggregationType
                End If

                ' Placeholders and special columns have no aggregation.
                Return AggregationType.Undefined
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether column has Unit.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property HasUnit As Boolean
            Get
                CheckDisposed()
                If HasTableColumn Then
                    ' A table column has a unit only when its model column is a measure value
                    ' column with a unit set.
                    Dim modelMeasureValueColumn As MeasureValueColumnBase = TryCast(TableColumn.ModelColumn, MeasureValueColumnBase)
                    If modelMeasureValueColumn IsNot Nothing Then
                        Return modelMeasureValueColumn.Unit IsNot Nothing
                    End If

                    Return False
                ElseIf HasGroupPropertyDefinition Then
                    Return _groupPropertyDefinition.HasUnit
                ElseIf HasGroupColumn Then
                    Return _groupColumn.Unit IsNot Nothing
                End If

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Gets Unit of column, if any.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Unit As UnitDefinitionBase
            Get
                CheckDisposed()

                If HasTableColumn Then
                    Dim modelMeasureValueColumn As MeasureValueColumnBase = TryCast(TableColumn.ModelColumn, MeasureValueColumnBase)
                    If modelMeasureValueColumn IsNot Nothing Then
                        Return modelMeasureValueColumn.Unit
                    End If

                    Return Nothing
                ElseIf HasGroupPropertyDefinition Then
                    If _groupPropertyDefinition.HasUnit Then
                        ' The group property's unit is resolved against this wrapper's Model,
                        ' which needs a live model view.
                        Return _groupPropertyDefinition.Unit(Model)
                    Else
                        Return Nothing
                    End If
                End If

                If HasGroupColumn Then
                    Return _groupColumn.Unit
                End If

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets associated Identity, if any.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Overloads ReadOnly Property Identity As IdentityBase
            Get
                CheckDisposed()

                If HasTableColumn Then
                    ' A table column reports its default identity.
                    Return TableColumn.DefaultIdentity
                ElseIf HasGroupPropertyDefinition Then
                    Return _groupPropertyDefinition.Identity
                ElseIf HasGroupColumn Then
                    Return _groupColumn.Identity
                ElseIf IsPlaceholder Then
                    Return _placeholderIdentity
                Else
                    If IsSpecial Then
                        ' A special column reports the identity stored for it, which may be
                        ' Nothing.
                        Return _specialIdentity
                    End If
                End If

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets and sets value distribution of column.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property ValueDistribution As ValueDistributionType
            Get
                ' Unlike the other members, this does not call CheckDisposed, so it can still be
                ' read and set after disposal.
                Return _valueDistribution
            End Get
            Set(value As ValueDistributionType)
                _valueDistribution = value
            End Set
        End Property

        ''' <summary>
        ''' Gets value distribution of column.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property ValueDistributionAsDisplayString As String
            Get
                Select Case ValueDistribution
                    Case ValueDistributionType.NoValues
                        Return ValueDistributionEmptyOrUnavailable
                    Case ValueDistributionType.SingleValue
                        Return ValueDistributionSingleValue
                    Case ValueDistributionType.MultipleValues
                        Return ValueDistributionDifferentValues
                    Case ValueDistributionType.UniqueValues
                        Return ValueDistributionAllDifferentValues
                    Case Else
                        ' Unrecognised values get the same text as Empty.
                        Return ValueDistributionEmptyOrUnavailable
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Gets property set display string.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property PropertySetDisplayString As String
            Get
                Dim propertySetName As String = Nothing
                CheckDisposed()
                If HasTableColumn Then
                    ' The Boolean result is not checked. A name left Nothing or empty falls back
                    ' to DirectProperties below.
                    PropertySetHelper.TryGetPropertySetName(TableColumn.ModelColumn, propertySetName)
                ElseIf HasGroupPropertyDefinition Then
                    PropertySetHelper.TryGetPropertySetName(Identity, propertySetName)
                ElseIf HasGroupColumn Then
                    PropertySetHelper.TryGetPropertySetName(GroupColumn, propertySetName)
                ElseIf IsPlaceholder Then
                    ' Placeholders and special columns get fixed text that is never empty, so they
                    ' never reach the fallback.
                    propertySetName = "Unknown Property"
                Else
                    propertySetName = "Direct Property"
                End If

                If String.IsNullOrEmpty(propertySetName) Then
                    Return DirectProperties
                End If

                Return propertySetName
            End Get
        End Property

        ''' <summary>
        ''' Gets a string that represents from which meta model is this column.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property DefinedByDisplayString As String
            Get
                ' TypeOf on Nothing is False, so a column without an identity shows "Unknown".
                If TypeOf Identity Is SemanticIdentity Then
                    ' The identity's Source must be an IdentificationGroupBase, otherwise CType
                    ' throws InvalidCastException.
                    Return CType(CType(Identity, SemanticIdentity).Source, IdentificationGroupBase).Name
                End If
                Return "Unknown"
            End Get
        End Property

        ''' <summary>
        ''' This is write-only; the value is read back only through Name.
        ''' </summary>
        Public WriteOnly Property GroupNameColumnNameOverride As String
            Set(value As String)
                _groupNameColumnNameOverride = value
            End Set
        End Property

        Public WriteOnly Property GroupCountColumnNameOverride As String
            Set(value As String)
                _groupCountColumnNameOverride = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether the current object is equal to another object of the same type.
        ''' </summary>
        ''' <param name="other">An object to compare with this object.</param>
        ''' <returns>true if the current object is equal to the <paramref name="other" /> parameter; otherwise, false.</returns>
        Public Overloads Function Equals(other As Column) As Boolean Implements IEquatable(Of Column).Equals
            ' Equality is by Key alone, so two wrappers over different objects with the same key
            ' are equal. Key calls CheckDisposed, so comparing a disposed wrapper throws
            ' ObjectDisposedException.
            Return Key.Equals(other.Key)
        End Function

        ''' <summary>
        ''' Serves as the default hash function. 
        ''' </summary>
        ''' <returns>A hash code for the current object.</returns>
        Public Overrides Function GetHashCode() As Integer
            ' The hash matches Equals by using Key. A disposed wrapper held in a hashed collection
            ' will throw on lookup.
            Return Key.GetHashCode()
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' The debugger calls this getter, so any exception is turned into its message
                ' instead of escaping.
                Try
                    Dim displayValue As String = String.Empty
                    ' A disposed wrapper shows an empty value, because the getters below would
                    ' throw ObjectDisposedException.
                    If Not IsDisposed Then
                        If HasTableColumn Then
                            displayValue = "Table column: "
                        ElseIf HasGroupPropertyDefinition Then
                            displayValue = "Group Property: "
                        ElseIf HasGroupColumn Then
                            displayValue = "Group Column: "
                        End If
                        ' Placeholders and special columns get no prefix, only the name, type and
                        ' aggregation.
                        displayValue += String.Format("{0}:{1}:{2}", Name, DataType, AggregationType)
                    Else
                        displayValue = String.Empty
                    End If
                    Return displayValue
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

#Region "IDisposable Support"
        Private _disposed As Boolean ' To detect redundant calls

        ''' <summary>
        ''' Gets a value indicating whether object is disposed.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Checks disposed state.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub CheckDisposed()
            ' Called at the start of nearly every member so that use after Dispose fails at once
            ' instead of returning stale data.
            If IsDisposed = True Then
                Throw New System.ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

        ''' <summary>
        ''' Disposes the object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Repeated calls do nothing.
            If Not Me._disposed Then

                ' References are only dropped here. The wrapped model objects are not disposed,
                ' since this wrapper does not own them.
                _tableColumn = Nothing
                _groupPropertyDefinition = Nothing
                _groupColumn = Nothing
                _specialIdentity = Nothing
                _modelView = Nothing
                ' From here on, members that call CheckDisposed throw ObjectDisposedException.
                _disposed = True
            End If
        End Sub
#End Region
    End Class
End Namespace
