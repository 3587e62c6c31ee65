' Adds a text-typed metadata column for inlined surfaces to the model's IFC2x3 geometries table,
' as part of the shared Tables class. The method looks up the geometries table by its constant
' key, resolves identities for the column and for the related property type and name against the
' given model, and registers the column under the column identity.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Geometry
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Entities
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Exchange.Source
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Exchange
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Collections
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Utilities
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Extensions
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Interfaces
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Textual
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Validation
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Exchange.Storage
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Exchange.Validation
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Properties
Imports System.Runtime.CompilerServices

Namespace Simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Tables

#Region "Metadata Columns"
#Region "Geometry Inlining"
    ''' <summary>
    ''' NoInlining stops the JIT from folding this method into its callers, so it stays a distinct
    ''' frame in stack traces and profiles.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub AddGeometryInliningColumns(model As Model)
        ' The model must already hold the geometries table, since no check is made here before it
        ' is used.
        Dim geometriesTable as Table = model.Tables(TABLE_IFC2X3_GEOMETRIES)

        Dim columnId As IdentityBase = DC.Identities.GetIdentity(IDENTITY_IFC2X3_METADATA_INLINED_SURFACES, model)
        Dim propertyTypeId As IdentityBase = DC.Identities.GetIdentity(IDENTITY_IFC2X3_METADATA_INLINED_SURFACES_PROPERTY_TYPE, model)
        Dim propertyNameId As IdentityBase = DC.Identities.GetIdentity(IDENTITY_IFC2X3_METADATA_INLINED_SURFACES_PROPERTY_NAME, model)

        ' The column holds text values and is keyed by the identity resolved above, so calling
        ' this twice on one model adds that same identity again.
        geometriesTable.Columns.Add(columnId, ColumnType.tString)
    End Sub
#End Region


#End Region
End Class
End Namespace
