' Abstract wrapper for the attributes shared by IFC4 constraint entities in the DataCube model.
' Subclasses supply the row or the table. This class maps string columns and the creating-actor
' reference onto properties, each read or written by column name on the underlying row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

        ''' <summary>
        ''' MustInherit with only protected constructors, so an instance can only come from a
        ''' concrete constraint subclass.
        ''' </summary>
        Public MustInherit Class IfcConstraint
            Inherits Ifc4Base

            Protected Sub New(ByVal row As Row)
                MyBase.New(row)
            End Sub

            ''' <summary>
            ''' Unlike the other Boolean constructors, this one has no explicit MyBase call, so
            ''' Visual Basic runs Ifc4Base's parameterless constructor, and the flag's value is not
            ''' used.
            ''' </summary>
            Protected Sub New(ByVal dummy As Boolean)
            End Sub

            Public Property Name As String
                Get
                    Return GetStringValue("Name")
                End Get
                Set(ByVal value As String)
                    SetStringValueIfChanged("Name", value)
                End Set
            End Property

            Public Property Description As String
                Get
                    Return GetStringValue("Description")
                End Get
                Set(ByVal value As String)
                    SetStringValueIfChanged("Description", value)
                End Set
            End Property

            Public Property ConstraintGrade As String
                Get
                    Return GetStringValue("ConstraintGrade")
                End Get
                Set(ByVal value As String)
                    SetStringValueIfChanged("ConstraintGrade", value)
                End Set
            End Property

            Public Property ConstraintSource As String
                Get
                    Return GetStringValue("ConstraintSource")
                End Get
                Set(ByVal value As String)
                    SetStringValueIfChanged("ConstraintSource", value)
                End Set
            End Property

            Public Property CreatingActor As Ifc4Base
                Get
                    ' Not cast to any actor class, so the getter yields whatever wrapper the
                    ' factory builds for the referenced row.
                    Return Factory.GetWrapper(MyBase.GetReferencedRow("CreatingActor"))
                End Get
                Set(ByVal value As Ifc4Base)
                    ' Requires a value that is not Nothing, since value.Row is read before the
                    ' reference is stored.
                    SetReferencedRow("CreatingActor", value.Row)
                End Set
            End Property

            ''' <summary>
            ''' Kept as a string column, so nothing here parses or validates a time; the text is
            ''' stored as given.
            ''' </summary>
            Public Property CreationTime As String
                Get
                    Return GetStringValue("CreationTime")
                End Get
                Set(ByVal value As String)
                    SetStringValueIfChanged("CreationTime", value)
                End Set
            End Property

            Public Property UserDefinedGrade As String
                Get
                    Return GetStringValue("UserDefinedGrade")
                End Get
                Set(ByVal value As String)
                    SetStringValueIfChanged("UserDefinedGrade", value)
                End Set
            End Property

        End Class

End Namespace
