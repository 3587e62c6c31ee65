Imports Belritro.simplebim.Developer.Desktop.Geometry3D
Imports Belritro.simplebim.Developer.Desktop.Geometry3D.Win32
Imports Belritro.simplebim.Developer.Desktop.Geometry3D.Win32.Enums
Imports Belritro.simplebim.Developer.Desktop.Addon.CadFaster3D.API.Enums
Imports WebStep

Partial Public Class CadFaster3DEngine

End Class
