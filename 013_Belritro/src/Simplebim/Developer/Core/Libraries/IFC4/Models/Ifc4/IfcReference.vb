' Wraps a data-cube row for a reference that names a type, an attribute and an instance, and that
' may link to a further inner reference. The string properties map straight onto row columns.
' InnerReference uses Factory to turn a referenced row into a typed wrapper on read, and turns the
' wrapper back into a row on write.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Partial Public Class IfcReference
	Inherits Ifc4Base

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

	Public Sub New(ByVal model As Model)

            'do not set any special properties to the model
            Dim table As Table = model.Tables(ifcEntityName)
            SetTable(table, False)
    End Sub

	Public Property TypeIdentifier As String
	  Get
		  Return GetStringValue(ifcreference_typeidentifier)
	  End Get

	  Set
		  Call SetStringValueIfChanged(ifcreference_typeidentifier, Value)
	  End Set
	End Property

	Public Property AttributeIdentifier As String
	  Get
		  Return GetStringValue(ifcreference_attributeidentifier)
	  End Get

	  Set
		  Call SetStringValueIfChanged(ifcreference_attributeidentifier, Value)
	  End Set
	End Property

	Public Property InstanceName As String
	  Get
		  Return GetStringValue(ifcreference_instancename)
	  End Get

	  Set
		  Call SetStringValueIfChanged(ifcreference_instancename, Value)
	  End Set
	End Property

	Public Property InnerReference As IfcReference
	  Get

		  ' InnerReference is itself an IfcReference, so a chain of any depth can be followed by
		  ' reading this property repeatedly until it returns Nothing.
		  Dim row = GetReferencedRow(ifcreference_innerreference)
		  Dim wrapper = Factory.GetWrapper(row)

		  If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcReference Then
			 Return CType(wrapper, IfcReference)
		  Else
			 Return Nothing
		  End If

	  End Get
	  Set(ByVal value As IfcReference)
		  ' Needs a non-Nothing value because its Row is read directly.
		  SetReferencedRow(ifcreference_innerreference, value.Row)
	  End Set
	End Property

End Class
End Namespace
