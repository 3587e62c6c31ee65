' Read-only view over a TableCollection: key lookup, count, first table, a key check and
' enumeration are each forwarded to the wrapped collection. The view offers no member that changes
' it.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports System.Collections.Generic

Namespace Query
    ''' <summary>
    '''   Is returned by the method <see cref="TableQueryItem.Tables(Model)" />
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TableReadOnlyCollection
        Implements IEnumerable(Of Table)

        ''' <summary>
        ''' Assigned only in the constructor; every member reads through it.
        ''' </summary>
        Private p_collection As TableCollection


        ''' <summary>
        ''' A missing key behaves exactly as lookup on the wrapped collection does.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As Identification.TableKey) As Table
            Get
                Return p_collection(key)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return p_collection.Count
            End Get
        End Property

        Public ReadOnly Property First As Table
            Get
                Return p_collection.First
            End Get
        End Property

        Public Sub New(ByVal seed As TableCollection)
            p_collection = seed
        End Sub


        Public Function Contains(ByVal key As Identification.TableKey) As Boolean
            Return p_collection.ContainsKey(key)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Table) Implements IEnumerable(Of DataModel.Table).GetEnumerator
            Return p_collection.GetEnumerator()
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Non-generic enumeration reuses the generic enumerator, so both yield the same tables
            ' in the same order.
            Return GetEnumerator()
        End Function
    End Class
End Namespace
