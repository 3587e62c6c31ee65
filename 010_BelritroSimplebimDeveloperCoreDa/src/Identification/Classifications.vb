' Defines classification and identity types that pair a key, name and description, held by the
' base classes, with an identification source and a reference string. SemanticIdentity turns that
' reference into a Uri by joining it to the source's base address, and takes its semantic level
' from the same source. Both identity classes put their text form into DebuggerDisplayValue, and
' ToString reuses it. SemanticIdentity clears its source when disposed, so members that read the
' source need a live, undisposed instance.
Imports Belritro.Simplebim.Developer.Core.DataCube.Presentation
Imports System
Imports System.ComponentModel
Namespace Identification

    ''' <summary>
    ''' Represents machine interpretable classification information.
    ''' </summary>
    <DebuggerDisplayAttribute("{DebuggerDisplayValue}")>
    Partial Public Class SemanticClassification
        Inherits ClassificationBase

        Private _source As IdentificationSource
        Private _machineInterpretableReference As String

        ''' <summary>
        ''' Along with the base values, the cube goes to the base constructor; the source and the
        ''' raw reference string are kept here as given, unchecked.
        ''' </summary>
        Friend Sub New(ByVal key As String, ByVal name As String, ByVal description As String, ByVal source As IdentificationSource, ByVal definitionReference As String, ByVal cube As Cube)
            MyBase.New(key, name, description, cube)
            Me._source = source
            Me._machineInterpretableReference = definitionReference
        End Sub

        Friend ReadOnly Property MachineInterpretableReference As String
            Get
                Return Me._machineInterpretableReference
            End Get
        End Property


    End Class

    ''' <summary>
    ''' Represents a named identity.
    ''' </summary>
    <DebuggerDisplayAttribute("{DebuggerDisplayValue}")>
    Partial Public NotInheritable Class NamedIdentity
        Inherits IdentityBase



        ''' <summary>
        ''' NamedIdentity holds no fields of its own, so there is nothing of its own to release.
        ''' </summary>
        Protected Overrides Sub DisposeChild()
            'Do nothing
        End Sub

        Public Overrides Function ToString() As String
            Return Me.DebuggerDisplayValue
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                ' The base value is read inside Try, so the debugger display and ToString show the
                ' exception message instead of throwing.
                Try
                    Return String.Format("ID = {0}", Me.DebuggerDisplayValueBase)
                Catch ex As Exception

                    Return ex.Message
                End Try
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Represents a machine interpretable group identity or classification.
    ''' </summary>
    <DebuggerDisplayAttribute("{DebuggerDisplayValue}")>
    Partial Public NotInheritable Class SemanticIdentity
        Inherits IdentityBase

        Private _source As IdentificationSource
        Private _machineInterpretableReference As String

        ''' <summary>
        ''' Unlike SemanticClassification, no cube is passed to the base constructor.
        ''' </summary>
        Friend Sub New(ByVal sourceKey As String, ByVal name As String, ByVal description As String, ByVal source As IdentificationSource, ByVal definitionReference As String)
            MyBase.New(sourceKey, name, description)
            Me._source = source
            Me._machineInterpretableReference = definitionReference
        End Sub

        ''' <summary>
        ''' The <see cref="IdentificationSource"></see> containing the original classification definition or group.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Source As IdentificationSource
            Get
                Return Me._source
            End Get
        End Property

        Friend ReadOnly Property MachineInterpretableReference As String
            Get
                Return Me._machineInterpretableReference
            End Get
        End Property

        ''' <summary>
        ''' Returns a value indicating if the <see cref="SemanticIdentity"/> has an <see cref="DefinitionReference"/>.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property HasDefinitionReference As Boolean
            Get
                ' Whitespace-only text counts as no reference here, while DefinitionReference
                ' checks only for null or empty, so a whitespace reference still goes to the Uri
                ' constructor there.
                Return String.IsNullOrWhiteSpace(Me._machineInterpretableReference) = False
            End Get
        End Property

        ''' <summary>
        ''' An <see cref="System.Uri"></see> to a digital standard such as https://www.uniclass.org.uk/fi_55.aspx
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property DefinitionReference As System.Uri
            Get
                ' Null or empty references give a fixed fallback Uri instead of an error.
                If String.IsNullOrEmpty(Me._machineInterpretableReference) Then
                    Return New Uri("https://www.uniclass.org.uk/fi_")
                End If
                ' With no base address, the stored reference must itself be an absolute URI, or
                ' the Uri constructor throws UriFormatException.
                If Me._source.DefinitionReferenceBase Is Nothing Then
                    Return New System.Uri(Me._machineInterpretableReference)
                End If
                ' Plain string joining with no separator added: a base ending in "/" plus
                ' reference "fi_55" gives the base text followed directly by "fi_55", so the base
                ' must end in the separator it needs.
                Return New System.Uri(Me._source.DefinitionReferenceBase.ToString() & Me._machineInterpretableReference)
            End Get
        End Property

        ''' <summary>
        ''' Reads through the source, so it throws NullReferenceException after DisposeChild has
        ''' cleared it.
        ''' </summary>
        Public ReadOnly Property SemanticLevel As SemanticLevel
            Get
                Return Me._source.SemanticLevel
            End Get
        End Property

        ''' <summary>
        ''' The base update changes name and description first; then the reference is replaced even
        ''' by Nothing, and the source stays unchanged.
        ''' </summary>
        Friend Overloads Sub Update(ByVal classificationName As String, ByVal classificationDescription As String, ByVal definitionReference As String)
            MyBase.Update(classificationName, classificationDescription)
            Me._machineInterpretableReference = definitionReference
        End Sub

        ''' <summary>
        ''' Disposes child class specific assignments
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub DisposeChild()
            ' Clearing the source makes Source return Nothing and makes members that read through
            ' it fail.
            Me._source = Nothing
        End Sub

        Public Overrides Function ToString() As String
            Return Me.DebuggerDisplayValue
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                ' After disposal _source.Name throws; the Catch turns that into the returned
                ' message.
                Try
                    Return String.Format("ID = {0} <{1}>", Me.DebuggerDisplayValueBase, Me._source.Name)
                Catch ex As Exception

                    Return ex.Message
                End Try
            End Get
        End Property
    End Class

End Namespace
