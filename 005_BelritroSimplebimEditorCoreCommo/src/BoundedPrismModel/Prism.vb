Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace BoundedPrismModel
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class Prism
        Implements IDisposable
        Implements IEquatable(Of Prism)
        Implements IComparable(Of Prism)

#Region "MEMBERS"
        ' REFERENCED
        Private _row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row
        Private _model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model
        Private _transformationMatrix As Belritro.Simplebim.Developer.Core.Math.Double.Matrix4
#End Region

#Region "PROPERTIES"
        Public ReadOnly Property HasRow As Boolean
            Get
                Return _row IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row
            Get
                Return _row
            End Get
        End Property

        Public ReadOnly Property Model() As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model
            Get
                Return _model
            End Get
        End Property

        Public ReadOnly Property HasTransformationMatrix() As Boolean
            Get
                Return _transformationMatrix IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property TransformationMatrix() As Belritro.Simplebim.Developer.Core.Math.Double.Matrix4
            Get
                Return _transformationMatrix
            End Get
        End Property

        Public ReadOnly Property Key() As Belritro.Simplebim.Developer.Core.DataCube.Identification.RowKey
            Get
                ' All row-less prisms get key 0, so Equals treats them as equal and CompareTo
                ' sorts them together.
                If Not HasRow Then Return New Belritro.Simplebim.Developer.Core.DataCube.Identification.RowKey(0)
                Return _row.Key
            End Get
        End Property

        ''' <summary>
        ''' A prism with neither a row nor a transformation matrix is invalid.
        ''' </summary>
        Public Overridable ReadOnly Property IsValid As Boolean
            Get
                Return HasRow OrElse HasTransformationMatrix
            End Get
        End Property

        Public ReadOnly Property Sides() As PrismSideCollection
            Get
                Return _sides
            End Get
        End Property
        Private _sides As PrismSideCollection
#End Region

#Region "OVERRIDES"
        ''' <summary>
        ''' Indicates whether the current object is equal to another object of the same type.
        ''' </summary>
        ''' <param name="other">An object to compare with this object.</param>
        ''' <returns>true if the current object is equal to the <paramref name="other" /> parameter; otherwise, false.</returns>
        Public Overloads Function Equals(ByVal other As Prism) As Boolean Implements IEquatable(Of Prism).Equals
            ' Compares keys only, so two row-less prisms with different matrices or sides are
            ' equal.
            Return Me.Key.Equals(other.Key)
        End Function

        ''' <summary>
        ''' Compares the current object with another object of the same type.
        ''' </summary>
        ''' <returns>A 32-bit signed integer that indicates the relative order of the objects being compared. The return value has the following meanings:
        ''' This method returns a 32-bit signed integer that indicates whether the current object precedes (-1), 
        ''' follows (1), or occurs in the same position (0) in the sort order as the other object.
        ''' </returns>
        Public Overloads Function CompareTo(ByVal other As Prism) As Integer Implements IComparable(Of Prism).CompareTo
            Return Me.Key.CompareTo(other.Key)
        End Function

#Region "DEBUGGER_DISPLAY"
        ''' <summary>
        ''' Hidden from IntelliSense; used only by the DebuggerDisplay attribute.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public ReadOnly Property DebuggerDisplayValue() As String
            Get
                ' Errors are caught so the debugger shows the message instead of failing, for
                ' example after Dispose when _sides is Nothing.
                Try
                    ' A prism without a row is shown with the SIDE label and only its side count.
                    If _row Is Nothing Then
                        Return "[SIDE] #" & CStr(_sides.Count)
                    End If

                    Return String.Format("[PRISM] {0} (Row#{1}) (Sides#{2})", _row.Table.Name, _row.KeyValue, _sides.Count)
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

#End Region
#End Region

#Region "DISPOSE"
        ' To detect redundant calls
        Private disposedValue As Boolean

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Repeated calls do nothing because of disposedValue.
            If Not Me.disposedValue Then
                If disposing Then
                    Me._row = Nothing
                    Me._model = Nothing
                    Me._transformationMatrix = Nothing
                    ' The sides collection is marked disposed before the reference is dropped;
                    ' afterwards Sides returns Nothing.
                    If Me._sides IsNot Nothing Then
                        ' Release the collection
                        Me._sides.SetDisposed()
                        Me._sides = Nothing
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region
    End Class
End Namespace
