' Carries the metadata of one template file (name, author, group, version, key, image, link and
' hash) and moves it to and from a SettingsNode. AddorReplaceSettingsNode writes these values into
' a child node under Key, and the SettingsNode constructor reads the same value names back.
' Md5Hash is stored when the object is built and is compared in HasChanged with a fresh hash of
' FileName. Instances sort by Name. The Xml namespace holds XmlSerializer classes for the template
' document: a SimplebimTemplate root whose TemplateItems list carries typed rule elements,
' including further TemplateItems lists.
Imports Belritro.Simplebim.Developer.Core
Imports System.Drawing
Imports System.IO

Imports Belritro.Simplebim.Developer.Core.Settings

''' <summary>
''' <see cref="TemplateInfo"/> haelt grundlegende Informationen zu einer Vorlage und deren Datei fest.
''' </summary>
<DebuggerDisplay("{_name} : {_version} : {_key}")>
Public Class TemplateInfo
    Implements IComparable(Of TemplateInfo)


    ''' <summary>
    ''' Md5Hash is either taken at construction or read back from settings. HasChanged compares it
    ''' with a fresh hash of FileName.
    ''' </summary>
    Public Property Md5Hash As String

    Public Property [ReadOnly] As Boolean

    Public Property Author As String

    Public Property Group As String

    Public Property Key As String

    Public Property Link As System.Uri

    Public Property Version As String

    Public Property Name As String

    Public Property Description As String

    Public Property Startup As Boolean


    Public Property Image As Image

    Public Property FileName As String

    ''' <summary>
    ''' Path.GetExtension returns the extension with its dot, for example ".xml" for "a.xml". With
    ''' withDot False, Substring(1) drops that dot to give "xml". A FileName with no extension
    ''' yields an empty string, and Substring(1) on it throws.
    ''' </summary>
    Public Function FileExtension(withDot As Boolean) As String
        If Not withDot Then
            Return Path.GetExtension(FileName).Substring(1)
        Else
            Return Path.GetExtension(FileName)
        End If

    End Function

    ''' <summary>
    ''' FileInfo.Name keeps the extension, so "C:\t\a.xml" gives "a.xml".
    ''' </summary>
    Public ReadOnly Property FileNameWithoutPath As String
        Get
            Return New IO.FileInfo(Me.FileName).Name
        End Get
    End Property

    Public ReadOnly Property FileNameWithoutExtension As String
        Get
            ' The dotted extension from FileExtension(True) is the postfix passed to
            ' Application.RemovePostfix. Here it is applied to the full path;
            ' FileNameWithoutPathAndExtension applies it to the bare file name instead.
            Return Application.RemovePostfix(Me.FileName, FileExtension(True), False)
        End Get
    End Property

    Public ReadOnly Property FileNameWithoutPathAndExtension As String
        Get
            Return Application.RemovePostfix(FileNameWithoutPath, FileExtension(True), False)
        End Get
    End Property

    Public Function HasChanged() As Boolean
        ' The stored hash may come from a different file than FileName (see the two-argument
        ' constructor). If it was taken from a temporary copy, this reports a change whenever the
        ' copy and the template file differ.
        Dim hash = Editor.Core.Common.Tools.GetMD5(FileName, True)
        Return Me.Md5Hash <> hash
    End Function

    Public Sub AddorReplaceSettingsNode(parentNode As SettingsNode)
        ' The child node is looked up or created by Key, so Key must be set before saving. Every
        ' value below is written into that one node.
        Dim node = parentNode.GetOrAddNode(Key)

        node.SetOrAddValue("FileName", Me.FileName)

        node.SetOrAddValue("Name", Name)
        ' Description alone goes through SetOrAddTextValue. The SettingsNode constructor reads it
        ' back by scanning node.Values for the name, not through a typed getter.
        node.SetOrAddTextValue("Description", Description)
        node.SetOrAddValue("Author", Author)
        node.SetOrAddValue("Group", Group)
        node.SetOrAddValue("Image", Image)
        node.SetOrAddValue("Version", Version)
        node.SetOrAddValue("Link", Link)
        node.SetOrAddValue("Md5Hash", Md5Hash)

        ' Both flags are written as Boolean values and are read back with False as the fallback
        ' argument.
        node.SetOrAddValue("Startup", Startup)
        node.SetOrAddValue("ReadOnly", [ReadOnly])

    End Sub

    Public Function CompareTo(other As TemplateInfo) As Integer _
     Implements IComparable(Of TemplateInfo).CompareTo
        ' String.CompareTo compares by the current culture. If other.Name is Nothing, this
        ' instance compares as greater.
        Return Me.Name.CompareTo(other.Name)
    End Function


    ''' <summary>
    ''' Leaves every property at its default, for callers to fill in one by one.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' hashFile is the file read for Md5Hash (a temporary copy of the template when one is open);
    ''' fileName is the template file itself.
    ''' </summary>
    Public Sub New(hashFile As String, fileName As String)
        ' Only FileName and Md5Hash are set here; the remaining metadata stays Nothing or False
        ' until assigned.
        Me.FileName = fileName
        Me.Md5Hash = Editor.Core.Common.Tools.GetMD5(hashFile, True)
    End Sub

    ''' <summary>
    ''' Reads back a node that AddorReplaceSettingsNode wrote.
    ''' </summary>
    Public Sub New(node As SettingsNode)
        Key = node.Key
        FileName = node.GetStringValue("FileName", Nothing).Value
        Name = node.GetStringValue("Name", Nothing).Value
        ' The loop keeps the last value named "Description". If there is none, Description stays
        ' Nothing.
        For Each item In node.Values
            If item.Name = "Description" Then Description = CStr(item.ValueAsObject)
        Next
        Author = node.GetStringValue("Author", Nothing).Value
        Group = node.GetStringValue("Group", Nothing).Value
        Image = node.GetImageValue("Image").Value
        Version = node.GetStringValue("Version", Nothing).Value
        Link = node.GetUriValue("Link", Nothing).Value
        Md5Hash = node.GetStringValue("Md5Hash", Nothing).Value
        Startup = node.GetBooleanValue("Startup", False).Value
        [ReadOnly] = node.GetBooleanValue("ReadOnly", False).Value
    End Sub
End Class


Namespace Xml

    ''' <summary>
    ''' Root element of a template XML document. TemplateItems and TemplateResources are its child
    ''' elements, and Key, Name and Version are its attributes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
    Public Class SimplebimTemplate

        Private templateItemsField As TemplateItems

        Private templateResourcesField As TemplateResources

        Private keyField As String

        Private nameField As String

        Private versionField As String = "1"

        Public Property TemplateItems() As TemplateItems
            Get
                Return Me.templateItemsField
            End Get
            Set
                Me.templateItemsField = Value
            End Set
        End Property

        Public Property TemplateResources() As TemplateResources
            Get
                Return Me.templateResourcesField
            End Get
            Set
                Me.templateResourcesField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property Key() As String
            Get
                Return Me.keyField
            End Get
            Set
                Me.keyField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = Value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer leaves out Version when it equals "1". On reading, a missing attribute
        ''' leaves the property at "1", the initial value of the field.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute("1"),
     System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = Value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' The Items array mixes rule elements of different classes. Because TemplateItems is itself
    ''' one of the allowed element types, item lists can nest.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
    Public Class TemplateItems

        ''' <summary>
        ''' Typed as Object because each entry can be any of the classes mapped on Items.
        ''' </summary>
        Private itemsField() As Object

        Private nameField As String


        ''' <summary>
        ''' Each XmlElementAttribute maps one element name to one class, which XmlSerializer uses to
        ''' pick the runtime type of every entry. Document order is kept in the array. Writing an
        ''' entry whose type is not listed here makes serialization fail.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("RequireProperty", GetType(RequireProperty)),
     System.Xml.Serialization.XmlElementAttribute("RequireStringPropertyValues", GetType(RequireStringPropertyValues)),
     System.Xml.Serialization.XmlElementAttribute("DefineIfcPropertySetProperty", GetType(DefineIfcPropertySetPropertyType)),
     System.Xml.Serialization.XmlElementAttribute("RequireObjects", GetType(RequireObjects)),
     System.Xml.Serialization.XmlElementAttribute("TemplateItemFilter", GetType(TemplateItemFilter)),
     System.Xml.Serialization.XmlElementAttribute("TemplateItems", GetType(TemplateItems)),
     System.Xml.Serialization.XmlElementAttribute("SetOrRemoveMetadata", GetType(SetOrRemoveMetadata)),
     System.Xml.Serialization.XmlElementAttribute("SetGroupPropertyValue", GetType(SetGroupPropertyValue)),
     System.Xml.Serialization.XmlElementAttribute("SetObjectPropertyValue", GetType(SetObjectPropertyValue)),
     System.Xml.Serialization.XmlElementAttribute("AddOrRemoveIdentity", GetType(AddOrRemoveIdentity)),
     System.Xml.Serialization.XmlElementAttribute("AddProperty", GetType(AddProperty)),
     System.Xml.Serialization.XmlElementAttribute("AddGroupCategory", GetType(AddGroupCategory)),
     System.Xml.Serialization.XmlElementAttribute("DefineIfcQuantitySetProperty", GetType(DefineIfcQuantitySetPropertyType)),
     System.Xml.Serialization.XmlElementAttribute("AddGroup", GetType(AddGroup)),
     System.Xml.Serialization.XmlElementAttribute("DefineIdentity", GetType(DefineIdentity)),
     System.Xml.Serialization.XmlElementAttribute("DefineIdentitySource", GetType(DefineIdentitySource)),
     System.Xml.Serialization.XmlElementAttribute("DefineAndAddIfcPropertySetProperty", GetType(DefineAndAddIfcPropertySetProperty)),
     System.Xml.Serialization.XmlElementAttribute("ApplyEnrichmentTable", GetType(ApplyEnrichmentTable)),
     System.Xml.Serialization.XmlElementAttribute("AssignGroupToCategory", GetType(AssignGroupToCategory))>
        Public Property Items() As Object()
            Get
                Return Me.itemsField
            End Get
            Set
                Me.itemsField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = Value
            End Set
        End Property
    End Class

End Namespace
