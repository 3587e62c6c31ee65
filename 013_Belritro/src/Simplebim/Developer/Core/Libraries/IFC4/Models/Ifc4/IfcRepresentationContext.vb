' Abstract base for representation-context wrappers, adding two string fields read with
' GetStringValue and written with SetStringValueIfChanged. Both constructors are protected and
' neither binds a table, so a subclass must call SetTable.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcRepresentationContext
        Inherits Ifc4Base

#Region "Constructors"

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Reached from subclass model constructors via MyBase.New(True); it goes to Ifc4Base's
        ''' parameterless constructor.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New()
        End Sub

#End Region

#Region "Properties"

        Public Property ContextIdentifier As String
            Get
                Return GetStringValue(FIELDID_IfcRepresentationContext_ContextIdentifier)
            End Get
            Set
                SetStringValueIfChanged(FIELDID_IfcRepresentationContext_ContextIdentifier, Value)
            End Set
        End Property

        Public Property ContextType As String
            Get
                Return GetStringValue(FIELDID_IfcRepresentationContext_ContextType)
            End Get
            Set
                SetStringValueIfChanged(FIELDID_IfcRepresentationContext_ContextType, Value)
            End Set
        End Property

#End Region

    End Class

End Namespace
