Namespace Simplebim.Developer.Core.Libraries.IFC2x3

    Partial Public Class Identities

        ''' <summary>
        ''' Entity names that part 026 hands to GetEntityIdentityKey. They are String constants
        ''' (the ENTITY_ constants of this class), so the key gets the name and not a number.
        ''' </summary>
        Public NotInheritable Class IfcEntityNameEnum
            Public Const IfcBeam As String = ENTITY_IFCBEAM
            Public Const IfcColumn As String = ENTITY_IFCCOLUMN
            Public Const IfcDoor As String = ENTITY_IFCDOOR
            Public Const IfcMember As String = ENTITY_IFCMEMBER
            Public Const IfcPlate As String = ENTITY_IFCPLATE
            Public Const IfcSlab As String = ENTITY_IFCSLAB

            Private Sub New()
            End Sub
        End Class

    End Class

End Namespace
