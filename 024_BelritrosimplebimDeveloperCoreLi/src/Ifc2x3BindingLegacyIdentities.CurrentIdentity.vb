Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Partial Public Class Ifc2x3BindingLegacyIdentities

    ''' <summary>
    ''' Gets the current identity .
    ''' </summary>
    ''' <param name="identity">The identity.</param>
    ''' <param name="model">The model.</param>
    ''' <returns>Identity.</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function GetCurrentIdentity(ByVal identity As SemanticIdentity, ByVal model As Model) As SemanticIdentity

        ' Only the source key is used for the lookup. A null identity throws
        ' NullReferenceException.
        Return GetCurrentIdentity(identity.SourceKey, model)

    End Function

End Class
