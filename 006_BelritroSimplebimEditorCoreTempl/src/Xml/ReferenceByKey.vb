Imports Belritro.Simplebim.Developer.IFC.IfcModels
Imports System.Xml.Serialization

Namespace Xml

#Region "Classes"


#End Region

#Region "Enumerations"


#End Region

End Namespace
