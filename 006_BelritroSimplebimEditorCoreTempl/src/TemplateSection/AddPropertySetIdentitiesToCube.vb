' Cube-identity section for property-set identities; all list handling comes from
' AddIdentitiesToCubeBase, and this class adds only the section type it reports.
Imports System.Xml.Serialization

Imports Infragistics.Documents.Excel

Namespace TemplateSection


    Public Class AddPropertySetIdentitiesToCube
        Inherits AddIdentitiesToCubeBase

#Region " Public Properties "

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.AddPropertySetIdentitiesToCube
            End Get
        End Property

#End Region

    End Class

End Namespace
