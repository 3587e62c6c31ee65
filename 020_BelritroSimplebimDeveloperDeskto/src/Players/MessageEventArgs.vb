' Wraps a message, held as a metadata collection, for delivery to handlers, optionally tagged with
' a guid. The one-argument constructor stores Guid.Empty, which HasGuid reports as having no guid.
' MessageAsModuleConfiguration offers the same message as key/value configuration entries.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core

Namespace Players
    Public Class MessageEventArgs

        Private m_Guid As Guid
        Private m_Message As Core.DataCube.Identification.MetadataCollection

        Friend Sub New(ByVal message As Core.DataCube.Identification.MetadataCollection)
            MyBase.New()
            m_Guid = Guid.Empty
            m_Message = message
        End Sub

        Friend Sub New(ByVal guid As Guid, ByVal message As Core.DataCube.Identification.MetadataCollection)
            MyBase.New()
            m_Guid = guid
            m_Message = message
        End Sub

        Public ReadOnly Property HasGuid() As Boolean
            Get
                Return Not m_Guid.Equals(Guid.Empty)
            End Get
        End Property

        Public ReadOnly Property Guid() As Guid
            Get
                Return m_Guid
            End Get
        End Property

        Public ReadOnly Property MessageAsMetadataCollection() As Core.DataCube.Identification.MetadataCollection
            Get
                Return m_Message
            End Get
        End Property

        ''' <summary>
        ''' Builds a new ModuleConfiguration on every read by copying each item's Key and Value in
        ''' collection order. Adding or removing entries in the result therefore leaves the stored
        ''' message unchanged. The message must not be Nothing when this property is read.
        ''' </summary>
        Public ReadOnly Property MessageAsModuleConfiguration() As Core.ModuleConfiguration
            Get
                Dim lc_Dictionary As New ModuleConfiguration()
                For Each objItem As Core.DataCube.Identification.MetadataItem In m_Message.Items
                    lc_Dictionary.Add(objItem.Key, objItem.Value)
                Next
                Return lc_Dictionary
            End Get
        End Property

    End Class
End Namespace
