Imports System.Xml.Serialization
Imports Belritro.Simplebim.Core.IfcEnrichment
Imports Belritro.Simplebim.Editor.Core.Template.Rules.Neighbours


Namespace Xml

#Region "Classes"


#End Region

#Region "Enumerations"


#End Region
End Namespace
