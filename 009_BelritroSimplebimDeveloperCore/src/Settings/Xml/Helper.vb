' Maps settings values to and from their XML-serializable wrappers. Before writing,
' TryConvertSimpleValueToXmlValue chooses a wrapper by the runtime type of a settings value. After
' reading, ConvertXmlValueToSimpleValue does the reverse and stores each deserialized entry in a
' SettingsNode, under the entry's Name, through SetOrAddValue. Both methods dispatch with Select
' Case True, so the first matching type test wins. Unrecognised types make them return False
' instead of throwing.
Imports Belritro.Simplebim.Developer.Core.Helpers
Imports Belritro.Simplebim.Developer.Core.Settings.Xml

Namespace Settings.Xml
    Public Class Helper

        ''' <summary>
        ''' The private constructor stops outside code from creating instances, because the class
        ''' offers only Shared members.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Returns True and sets xmlItem when item is one of the listed settings value types.
        ''' Otherwise it returns False and leaves xmlItem as the caller passed it. A Nothing item
        ''' fails every TypeOf test and also returns False.
        ''' </summary>
        Friend Shared Function TryConvertSimpleValueToXmlValue(ByVal item As Object,
                                   ByRef xmlItem As XmlValueBase) As Boolean

            ' Cases are tested from top to bottom and only the first match runs. If one listed
            ' type derives from another, the earlier case takes it, so changing the order can
            ' change which wrapper is built.
            Select Case True

                Case TypeOf item Is SettingsStringValue
                    xmlItem = New StringValue(DirectCast(item, SettingsStringValue))
                Case TypeOf item Is SettingsTextValue
                    xmlItem = New TextValue(DirectCast(item, SettingsTextValue))
                Case TypeOf item Is SettingsIntegerValue
                    xmlItem = New IntegerValue(DirectCast(item, SettingsIntegerValue))
                Case TypeOf item Is SettingsIntegerListValue
                    xmlItem = New IntegerListValue(DirectCast(item, SettingsIntegerListValue))
                Case TypeOf item Is SettingsDoubleValue
                    xmlItem = New DoubleValue(DirectCast(item, SettingsDoubleValue))
                Case TypeOf item Is SettingsBooleanValue
                    xmlItem = New BooleanValue(DirectCast(item, SettingsBooleanValue))
                Case TypeOf item Is SettingsStringListValue
                    xmlItem = New StringListValue(DirectCast(item, SettingsStringListValue))
                Case TypeOf item Is SettingsGuidValue
                    xmlItem = New GuidValue(DirectCast(item, SettingsGuidValue))
                Case TypeOf item Is SettingsUriValue
                    xmlItem = New UriValue(DirectCast(item, SettingsUriValue))
                Case TypeOf item Is SettingsImageValue
                    xmlItem = New ImageValue(DirectCast(item, SettingsImageValue))
                Case TypeOf item Is SettingsArgbValue
                    xmlItem = New ArgbValue(DirectCast(item, SettingsArgbValue))
                ' Any other type, Nothing included, is not converted.
                Case Else
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Node must be a SettingsNode: for any matched type, DirectCast fails on other objects,
        ''' and a Nothing node fails when SetOrAddValue is called. Returns False for an unrecognised
        ''' type, or for a GUID or URI that does not parse. Otherwise it returns True.
        ''' </summary>
        Friend Shared Function ConvertXmlValueToSimpleValue(ByVal xmlItem As Object,
                                         ByVal node As Object) As Boolean
            Select Case True
                Case TypeOf xmlItem Is StringValue
                    Dim stringItem As StringValue = DirectCast(xmlItem, StringValue)
                    ' A blank Type stores the string through the SetOrAddValue overload that takes
                    ' no EncryptionType.
                    If String.IsNullOrWhiteSpace(stringItem.Type) Then
                        DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, stringItem.Value)
                    ElseIf stringItem.Type = "" Then
                        DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, stringItem.Value, EncryptionType.Encrypted)
                    ElseIf stringItem.Type = "" Then
                        DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, stringItem.Value, EncryptionType.UserEncrypted)
                    End If
                Case TypeOf xmlItem Is TextValue
                    DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, DirectCast(xmlItem, TextValue).Value)
                Case TypeOf xmlItem Is StringListValue
                    DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, DirectCast(xmlItem, StringListValue).Value)
                Case TypeOf xmlItem Is IntegerValue
                    DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, DirectCast(xmlItem, IntegerValue).Value)
                Case TypeOf xmlItem Is IntegerListValue
                    DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, DirectCast(xmlItem, IntegerListValue).Value)
                Case TypeOf xmlItem Is DoubleValue
                    DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, DirectCast(xmlItem, DoubleValue).Value)
                Case TypeOf xmlItem Is BooleanValue
                    DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, DirectCast(xmlItem, BooleanValue).Value)
                Case TypeOf xmlItem Is GuidValue
                    Dim value As Guid
                    ' When Application.TryGetGuid fails, nothing is written to node and False
                    ' tells the caller the entry was dropped.
                    If Application.TryGetGuid(DirectCast(xmlItem, GuidValue).Value, value) Then
                        DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, value)
                    Else
                        Return False
                    End If
                Case TypeOf xmlItem Is UriValue
                    Dim value As Uri = Nothing
                    ' RelativeOrAbsolute accepts relative references such as "folder/file.xml" as
                    ' well as absolute URIs. Null text fails to parse and returns False without
                    ' touching node.
                    If Uri.TryCreate(DirectCast(xmlItem, UriValue).Value, UriKind.RelativeOrAbsolute, value) Then
                        DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, value)
                    Else
                        Return False
                    End If
                Case TypeOf xmlItem Is ImageValue
                    DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, DirectCast(xmlItem, ImageValue).Value)
                Case TypeOf xmlItem Is ArgbValue
                    ' A list that does not hold exactly four numbers is stored as Color.Empty
                    ' instead of being rejected, so this case still returns True.
                    DirectCast(node, SettingsNode).SetOrAddValue(DirectCast(xmlItem, XmlValueBase).Name, DirectCast(xmlItem, ArgbValue).ColorValue)

                ' Unknown wrapper types leave node unchanged.
                Case Else
                    Return False
            End Select
            Return True
        End Function

    End Class
End Namespace
