Imports System.ComponentModel
Imports System.Xml.Serialization


Imports JalroNia.Core.DataCube
Imports JalroNia.Core.DataCube.DataModel
Imports JalroNia.Core.DataCube.Query

Imports Belritro.Simplebim.Developer
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Common.ExcelCore
Imports Belritro.Simplebim.Developer.Core

Imports RowFilterRules
Imports Infragistics.Documents.Excel

Partial Public Class TemplateEngine


End Class
