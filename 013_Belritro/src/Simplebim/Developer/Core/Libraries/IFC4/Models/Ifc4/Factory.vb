Imports Belritro.Simplebim.Developer.Core.Application.EntitiesBasic

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Partial Public Class Factory


#Region "Functions"
        ''' <summary>
        ''' Private so code outside this class cannot create a Factory instance.
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <summary>
        ''' The New(row) constructor of each wrapper class asked for so far, by full class name;
        ''' Nothing where the class is missing, abstract or has no such constructor.
        ''' </summary>
        Private Shared ReadOnly _rowConstructors As New Dictionary(Of String, System.Reflection.ConstructorInfo)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Wraps a row in the class of its table's IFC4 entity (table identity "IFC4:IfcWall" gives
        ''' IfcWall). Nothing for Nothing, and for a row no wrapper class fits; callers skip those.
        ''' </summary>
        Public Shared Function GetWrapper(row As DataCube.DataModel.Row) As Ifc4Base
            Return TryCast(CreateWrapper(row, "IFC4:", GetType(Factory)), Ifc4Base)
        End Function

        ''' <summary>
        ''' Finds the row's entity from the table identity whose key starts with keyPrefix (else the
        ''' table name) and creates the wrapper class of that name in factoryType's namespace.
        ''' </summary>
        Friend Shared Function CreateWrapper(row As DataCube.DataModel.Row, keyPrefix As String, factoryType As Type) As ModelRowWrapperBase
            If row Is Nothing Then Return Nothing
            Dim entityName As String = row.Table.Name
            For Each identity As DataCube.Identification.IdentityBase In row.Table.Identities
                If identity.SourceKey IsNot Nothing AndAlso identity.SourceKey.StartsWith(keyPrefix, StringComparison.OrdinalIgnoreCase) Then
                    entityName = identity.SourceKey.Substring(keyPrefix.Length)
                    Exit For
                End If
            Next
            Dim className As String = factoryType.Namespace & "." & entityName
            Dim constructor As System.Reflection.ConstructorInfo = Nothing
            SyncLock _rowConstructors
                If Not _rowConstructors.TryGetValue(className, constructor) Then
                    Dim wrapperType As Type = factoryType.Assembly.GetType(className, False, True)
                    If wrapperType IsNot Nothing AndAlso Not wrapperType.IsAbstract AndAlso GetType(ModelRowWrapperBase).IsAssignableFrom(wrapperType) Then
                        constructor = wrapperType.GetConstructor({GetType(DataCube.DataModel.Row)})
                    End If
                    _rowConstructors(className) = constructor
                End If
            End SyncLock
            If constructor Is Nothing Then Return Nothing
            Return DirectCast(constructor.Invoke({row}), ModelRowWrapperBase)
        End Function


#End Region


    End Class
End Namespace
