' Cube-identity section for custom identities that reuses the item list of AddIdentitiesToCubeBase
' and differs only in the section type it reports.
Imports System.Xml.Serialization

Imports Infragistics.Documents.Excel

Namespace TemplateSection


    Public Class AddCustomIdentitiesToCube
        Inherits AddIdentitiesToCubeBase

#Region " Public Properties "

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.AddIdentitiesToCube
            End Get
        End Property

#End Region

    End Class

End Namespace
