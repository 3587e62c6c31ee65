Imports System.Drawing
Namespace Exchange

    ''' <summary>
    '''     Base class for exchange sequences such as DedravaRexequence. These classes share these properties.
    ''' </summary>
    Public MustInherit Class ExchangeSequence

        ''' <summary>
        '''     Base class constructor
        ''' </summary>
        ''' <param name="sequenceGuid">Guid of the corresponding sequence</param>
        Protected Sub New(ByVal sequenceGuid As Guid)
            ' The constructor is Protected, so every derived sequence must supply its own Guid.
            MyBase.New()
            ' SequenceGuid is read-only and set only here; it is the key in
            ' DedravaRexequenceCollection, which therefore cannot change while the item is
            ' stored.
            Me.SequenceGuid = sequenceGuid
        End Sub

        ''' <summary>
        '''     SequenceGuid represents the unique identifier associated to a particular sequence
        ''' </summary>
        ''' <returns>SequenceGuid GUID</returns>
        Public ReadOnly Property SequenceGuid As Guid

        ''' <summary>
        '''     Sequence Name. Stores a free-form human readable identifier for the sequence
        ''' </summary>
        Public Property Name As String

        ''' <summary>
        '''     Sequence Description
        ''' </summary>
        Public Property Description As String

        ''' <summary>
        '''     Image representing a particular sequence
        ''' </summary>
        Public Property Image As Image

        ''' <summary>
        '''     Tooltip displayed when hovering over a sequence item
        ''' </summary>
        Public Property Tooltip As String

    End Class
End Namespace
