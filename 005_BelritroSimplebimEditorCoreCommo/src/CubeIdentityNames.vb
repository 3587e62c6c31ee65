' The include/exclude classification keys under the names IncludeExcludeEngine looks them up by:
' they are the Simplebim classification keys of DC.Classifications (part 011).
Friend Class CubeIdentityNames
    Public Const Included As String = Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Classifications.KEY_SIMPLEBIM_IN
    Public Const Excluded As String = Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Classifications.KEY_SIMPLEBIM_OUT
    Public Const NotDecidedYet As String = Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Classifications.KEY_SIMPLEBIM_NOTDECIDEDYET
    Public Const IncludedContainer As String = Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Classifications.KEY_SIMPLEBIM_CONTAINER_IN
    Public Const ExcludedContainer As String = Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Classifications.KEY_SIMPLEBIM_CONTAINER_OUT
End Class

' The identity key IncludeExcludeEngine.DistributionPortIdentity looks up: the IFC4 entity identity of IfcDistributionPort, its table's identity (013 Tables.AddTables).
Friend Class IdentityEnum
    Public Const IfcDistributionPortKey As String = Global.Belritro.Simplebim.Developer.Core.Libraries.IFC4.EntityKeys.IfcDistributionPort
End Class
