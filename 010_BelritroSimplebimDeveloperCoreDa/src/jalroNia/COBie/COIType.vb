Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.jalroNia.COBie

Partial Public Class COIType
    Inherits CoreObject

End Class
End Namespace
