' Describes one loadable module and what kind it is. The read-only properties expose the module's
' type, assembly, version, display data, identity, enabled flag and configuration. The kind checks
' look up interfaces on the stored Type by full name. GetInstance creates an object of that Type
' by reflection. Every kind check and GetInstance read Type, so Type must be set before any of
' them is used.
Imports System.ComponentModel
Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange


Namespace Loader
    <DebuggerDisplay("Name = {Name}")> Public Class ModuleInfo
        Private m_Type As Type
        Private m_Name As String
        Private m_Description As String
        ''' <summary>
        ''' Stored as a Bitmap but exposed through the Image property as the more general Image
        ''' type.
        ''' </summary>
        Private m_Image As Bitmap
        Private m_Guid As Guid
        Private m_Enabled As Boolean
        Private m_Assembly As String
        Private m_Version As Version
        Private m_Configuration As ModuleConfiguration

        Public ReadOnly Property Type As Type
            Get
                Return Me.m_Type
            End Get
        End Property

        Public ReadOnly Property Assembly As String
            Get
                Return Me.m_Assembly
            End Get
        End Property

        Public ReadOnly Property Version As Version
            Get
                Return Me.m_Version
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Me.m_Name
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return Me.m_Description
            End Get
        End Property


        Public ReadOnly Property Image As Image
            Get
                Return Me.m_Image
            End Get
        End Property

        Public ReadOnly Property Guid As Guid
            Get
                Return Me.m_Guid
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean
            Get
                Return Me.m_Enabled
            End Get
        End Property

        Public ReadOnly Property IsLayer As Boolean
            Get
                Return Not Me.Type.GetInterface("") Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsCubifier As Boolean
            Get
                ' Type.GetInterface with a full interface name returns that interface if the type
                ' implements it, or Nothing if it does not, so the result is True only for
                ' implementers. If Type is Nothing, the call throws instead of returning False.
                Return Not Me.Type.GetInterface("Belritro.simplebim.Developer.Core.Runtime.Exchange.ICubifierModule") Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsDecubifier As Boolean
            Get
                Return Not Me.Type.GetInterface("Belritro.simplebim.Developer.Core.Runtime.Exchange.IDecubifierModule") Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsModelView As Boolean
            Get
                Return Not Me.Type.GetInterface("Belritro.simplebim.Developer.Core.Runtime.IModelViewModule") Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsTemplate As Boolean
            Get
                Return Not Me.Type.GetInterface("") Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' retrieves the configuration that is being performed by this module
        ''' </summary>
        Public ReadOnly Property Configuration As ModuleConfiguration
            Get
                Return Me.m_Configuration
            End Get
        End Property

        ''' <summary>
        ''' retrieves an information wheter a configuration exists;
        ''' </summary>
        ''' <returns>true, if the configuration stuff is at least one item</returns>
        Public ReadOnly Property HasConfiguration As Boolean
            Get
                ' True when Configuration holds at least one item; an empty configuration gives
                ' False. Configuration must not be Nothing, because Count is read directly.
                Return Me.Configuration.Count > 0
            End Get
        End Property

        Public Function GetInstance() As Object
            Try
                ' Activator.CreateInstance(Type) calls the type's parameterless constructor. Any
                ' failure, such as a missing constructor or an exception thrown inside it, is
                ' caught and turned into Nothing, so callers must test the result before using it.
                Return Activator.CreateInstance(Me.Type)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


    End Class
End Namespace
