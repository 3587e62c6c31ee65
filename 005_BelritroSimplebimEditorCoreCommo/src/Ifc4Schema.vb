' Written from its only caller (IncludeExcludeEngine.IsDistributionPortRowViewIncluded), which names the
' port direction values through an ifc4schema namespace that exists nowhere else: the three members it reads.
Namespace ifc4schema
    Friend Enum IfcDistributionPortTypeEnum
        SOURCE
        SINK
        SOURCEANDSINK
    End Enum
End Namespace
