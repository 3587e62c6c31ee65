' Cube-identity section for element-quantity identities; it takes its items, emptiness and
' validity from AddIdentitiesToCubeBase and only supplies its own section type.
Imports System.Xml.Serialization

Imports Infragistics.Documents.Excel

Namespace TemplateSection


    Public Class AddElementQuantityIdentitiesToCube
        Inherits AddIdentitiesToCubeBase

#Region " Public Properties "

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.AddElementQuantityIdentitiesToCube
            End Get
        End Property

#End Region

    End Class

End Namespace
