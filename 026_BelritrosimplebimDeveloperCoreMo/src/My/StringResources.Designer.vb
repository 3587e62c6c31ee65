' Missing from the first commit: the strongly typed class over My/StringResources.resx, with
' the strings BuildingStoreyNameTemplate reads.
Option Strict On
Option Explicit On

Namespace My

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module StringResources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Belritro.simplebim.Developer.Core.Modules.IFC2x3Layers.StringResources", GetType(StringResources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property analogyLabel() As String
            Get
                Return ResourceManager.GetString("analogyLabel")
            End Get
        End Property

        Friend ReadOnly Property BuildingStorey() As String
            Get
                Return ResourceManager.GetString("BuildingStorey")
            End Get
        End Property

        Friend ReadOnly Property IfcObjectDefinition() As String
            Get
                Return ResourceManager.GetString("IfcObjectDefinition")
            End Get
        End Property

        Friend ReadOnly Property IfcRelAggregates() As String
            Get
                Return ResourceManager.GetString("IfcRelAggregates")
            End Get
        End Property

        Friend ReadOnly Property IfcSite() As String
            Get
                Return ResourceManager.GetString("IfcSite")
            End Get
        End Property

        Friend ReadOnly Property Label() As String
            Get
                Return ResourceManager.GetString("Label")
            End Get
        End Property

        Friend ReadOnly Property RelatingObject() As String
            Get
                Return ResourceManager.GetString("RelatingObject")
            End Get
        End Property

        Friend ReadOnly Property skemaId() As String
            Get
                Return ResourceManager.GetString("skemaId")
            End Get
        End Property
    End Module
End Namespace
