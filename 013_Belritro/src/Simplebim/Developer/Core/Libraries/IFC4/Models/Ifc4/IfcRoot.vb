' Abstract wrapper giving typed access to the identity, owner history, name and description
' attributes that derived IFC entity wrappers share, with every read and write going to the
' wrapped Row through base-class helpers. Derived classes either wrap an existing Row or use the
' Boolean constructor and then bind a table themselves, as IfcRoof does with SetTable.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcRoot
    Inherits Ifc4Base

    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The Boolean value is ignored and only selects the parameterless base constructor, so the
    ''' caller must attach a table afterwards.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New()
    End Sub

    'region Properties

    Public Property GlobalId As String
        Get
            Return GetStringValue(AttributeNames.GlobalId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(AttributeNames.GlobalId, value)
        End Set
    End Property

    Public Property OwnerHistory As IfcOwnerHistory
        Get
            Dim result As IfcOwnerHistory
            ' A missing reference, or a row that wraps to some other type, makes the getter return
            ' Nothing instead of throwing.
            Dim entity As Ifc4Base = Factory.GetWrapper(GetReferencedRow(AttributeNames.OwnerHistory))
            If (entity IsNot Nothing) AndAlso (TypeOf (entity) Is IfcOwnerHistory) Then
                result = DirectCast(entity, IfcOwnerHistory)
            Else
                result = Nothing
            End If
            Return result
        End Get
        Set(value As IfcOwnerHistory)
            ' The value must not be Nothing, because its Row is read to store the reference.
            SetReferencedRow(AttributeNames.OwnerHistory, value.Row)
        End Set
    End Property

    Public Property Name As String
        Get
            Return GetStringValue(AttributeNames.Name)
        End Get
        Set(value As String)
            SetStringValueIfChanged(AttributeNames.Name, value)
        End Set
    End Property

    Public Property Description As String
        Get
            Return GetStringValue(AttributeNames.Description)
        End Get
        Set(value As String)
            SetStringValueIfChanged(AttributeNames.Description, value)
        End Set
    End Property

    'endregion

End Class
End Namespace
