Imports Belritro.Simplebim.Developer.Core.DataCube.Globalization

Namespace Results

#Region " TableValueCellInfo "

    ''' <summary>
    ''' Represents a table value cell.
    ''' </summary>
    Public NotInheritable Class TableValueCellInfo
        Inherits TableValueCellInfoBase

#Region " Public properties "

        ''' <summary>
        ''' Gets the value of the cell.
        ''' </summary>
        Public Shadows ReadOnly Property Value As Object
            Get
                Return (Me.mValue)
            End Get
        End Property

#End Region

#Region " Internal functions "

        ''' <summary>
        ''' Returns False when results is Nothing or has no current value, because the function then
        ''' ends without a Return and a Boolean defaults to False.
        ''' </summary>
        Friend Overloads Function BuildValue(Of TResultValue As ResultValueBase)(ByVal results As ResultSetBase(Of TResultValue)) As Boolean

#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
            If results IsNot Nothing Then
                With results
                    If .Current IsNot Nothing Then
                        Return (Me.BuildValue(.Current))
                    End If
                End With
            End If

        End Function

#End Region

    End Class

#End Region

End Namespace
