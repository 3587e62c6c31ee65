Imports Belritro.simplebim.Appl
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer

Partial Public Class Maps
#Region " DataCube - MVD ... process DataCube content according the respective MVD specification "

#End Region
End Class
