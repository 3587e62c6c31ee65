Imports Belritro.simplebim.Developer.Core.DataCube.Information

Namespace Identification

'''<summary>
''' A semantic identity is a reference for understanding the meaning ob the object. Sometimes a 
''' global unique identifier is used in order to reference objects. Such GUID are very stable, 
''' however not readable for humans.
''' 
''' The semantic identifier, however, is an identifier concept that uses a GUID str as well as a
''' reference to an external dictionary, wherein further understanding about this GUID can be 
''' found in the context of a human-readable information.
''' </summary>
<System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
Public NotInheritable Class SemanticIdentity
Inherits IdentityBase

    Private MSource As IdentificationSource

    ''' <summary>
    ''' The source of identity defines the definition for this identity, for example an ISO standard or 
    ''' a different identity defining source standard, convention or library.
    ''' </summary>
    Public ReadOnly Property Source() As IdentificationSource
        Get
            Return MSource
        End Get
    End Property

    Private MSemanticIdentityString As String
    Friend Function GetSemanticIdentityString() As String
        Return MSemanticIdentityString
    End Function


    ''' <summary>
    ''' Please note that for this version of the DataCube, the DefinitionReference is equivalent to the
    ''' SemanticIdentityString.
    '''
    ''' This reference provides a link to a standard document, plain text reference or software library,
    ''' that has been used to reference this semantic identity. It combines the base locator of the
    ''' definition reference of the Identity Source, or, in case it is not unset, it only passes the
    ''' Semantic Identity String
    ''' </summary>
    Public ReadOnly Property DefinitionReference() As Uri
        Get

            ' Null and empty identity strings both yield the fixed fallback document, and Source
            ' is not read on this path.
            If String.IsNullOrEmpty(MSemanticIdentityString) Then
                Return New Uri("http://www.regola-system.com/dl/FF/FF-list.pdf")
            Else

                ' Source is read here, so this path needs Source set; after DisposeChild it is
                ' Nothing.
                If MSource.DefinitionReferenceBase IsNot Nothing Then
                    ' The base text and the identity string are joined with nothing in between, so
                    ' the base must already end with any separator the identity string needs.
                    Return New Uri(MSource.DefinitionReferenceBase.ToString() & MSemanticIdentityString)
                Else
                    ' Without a base, the identity string must itself be an absolute URI,
                    ' otherwise the Uri constructor throws a UriFormatException.
                    Return New Uri(MSemanticIdentityString)
                End If

            End If
        End Get
    End Property


    ''' <summary>
    ''' Semantic level for the object. Semantic level handles the question: how high-class or low-class
    ''' is the semantic information for this object. Some more detailed information can be provided, for 
    ''' instance, when the information is available from different international information standards like
    ''' Construction Operations Building Information Exchange (COBie), Industry Foundation Classes (IFC),
    ''' or product catalogues only presented as PDF files, such as ETIM and OMNICLASS catalogues. Some
    ''' object may have also had their semantic information associated with no standard whatsoever, for
    ''' instance from the product manufacturer's .doc, .tif, or .pdf technical appendixes.
    ''' </summary>
    Public ReadOnly Property SemanticLevel() As SemanticLevel
        Get
            ' Assume the semantic level is equal to the identity source level
            Return MSource.SemanticLevel
        End Get
    End Property


    ''' <summary>
    ''' Update the object with new values.
    ''' </summary>
    Friend Overloads Sub Update(ByVal SourceCode As String, ByVal SourceDescription As String, ByVal semanticIdentificationString As String)
        MyBase.Update(SourceCode, SourceDescription)
        ' The base class stores the source code and description; only the identity string is kept
        ' here.
        MSemanticIdentityString = semanticIdentificationString
    End Sub

    Protected Overrides Sub DisposeChild()
        ' After disposal, Source returns Nothing and SemanticLevel can no longer be read.
        MSource = Nothing
    End Sub

End Class
End Namespace
