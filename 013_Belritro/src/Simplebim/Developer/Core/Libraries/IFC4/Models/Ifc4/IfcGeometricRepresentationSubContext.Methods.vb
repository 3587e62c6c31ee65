Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcGeometricRepresentationSubContext
    Inherits IfcGeometricRepresentationContext

#Region "Constructors"

    Public Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tb = model.Tables(IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_TABLE_NAME)
        SetTable(tb, False)
    End Sub

#End Region

#Region "Properties"
        '''<summary>
''' Backward reference link to the context, of which this context is a sub ordinate context.
'''</summary>
Public Property ParentContext As IfcGeometricRepresentationContext
    Get
        Dim pc = Factory.GetWrapper(GetReferencedRow(IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_PARENTCONTEXT))
        ' This class inherits IfcGeometricRepresentationContext, so a parent that is itself a
        ' subcontext also passes this check.
        If pc IsNot Nothing AndAlso TypeOf pc Is IfcGeometricRepresentationContext Then 
            Return DirectCast(pc, IfcGeometricRepresentationContext)
        Else
            ' No reference, or a reference to any other type, gives Nothing.
            Return Nothing
        End If
        
    End Get
    Set(value As IfcGeometricRepresentationContext)
        ' value must not be Nothing, because its Row is read directly.
        SetReferencedRow(IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_PARENTCONTEXT, value.Row)
    End Set
End Property

        '''<summary>
''' Scale factor of the target drawing or view with respect to the next super-ordinate context.
'''</summary>
Public Property TargetScale As Double?
    Get
        Return GetDoubleValue(IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_TARGETSCALE)
    End Get
    Set(value As Double?)
        SetDoubleValueIfChanged(IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_TARGETSCALE, value)
    End Set
End Property

        '''<summary>
''' Purpose of this representation context, pre-defined as model view or plan view. The informal proposition is either 'MODEL_VIEW' or 'PLAN_VIEW'.
'''</summary>
Public Property TargetView As String
    Get
        Return GetStringValue(IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_TARGETVIEW)
    End Get
    Set(value As String)
        ' Stored as given. Nothing here checks it against MODEL_VIEW, PLAN_VIEW or USERDEFINED.
        SetStringValueIfChanged(IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_TARGETVIEW, value)
    End Set
End Property

        '''<summary>
''' User-defined purpose of this representation context. The value, if specified, shall be set when TargetView is set to USERDEFINED.
'''</summary>
Public Property UserDefinedTargetView As String
    Get
        Return GetStringValue(IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_USERDEFINEDTARGETVIEW)
    End Get
    Set(value As String)
        ' Written independently of TargetView. Nothing here enforces that TargetView is
        ' USERDEFINED.
        SetStringValueIfChanged(IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_USERDEFINEDTARGETVIEW, value)
    End Set
End Property
#End Region

End Class
End Namespace
