' Wraps a sequence relationship row between two processes, with an optional lag-time reference and
' two optional string fields. The process and lag references are read by resolving the stored row
' through Factory.GetWrapper and checking its type. They are written by storing the given
' wrapper's Row. The two strings go through GetStringValue and SetStringValueIfChanged, and
' nothing in the class ties them to each other, so callers keep SequenceType and
' UserDefinedSequenceType consistent.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace  Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRelSequence
    Inherits IfcRelConnects


    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Sub New(ByVal model As Model)
        MyBase.New(True)
        ' Binds the new wrapper to the sequence table found in the model under this constant.
        Dim table As Table = model.Tables(IFCConstants.IFCRELSEQUENCE)
        SetTable(table, False)
    End Sub

    ''' <summary>
    ''' RelatingProcess : IfcProcess
    ''' </summary>
    Public Property RelatingProcess() As IfcProcess
        Get
            ' Returns Nothing both when no process row is stored and when the row wraps something
            ' that is not a process.
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELSEQUENCE.RELATINGPROCESS))
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcProcess Then
                Return DirectCast(wrapper, IfcProcess)
            End If
            Return Nothing
        End Get
        Set(value As IfcProcess)
            SetReferencedRow(IFCRELSEQUENCE.RELATINGPROCESS, value.Row)
        End Set
    End Property

    ''' <summary>
    ''' RelatedProcess : IfcProcess
    ''' </summary>
    Public Property RelatedProcess() As IfcProcess
        Get
            ' Same type as RelatingProcess but its own column, so swapping the two ends takes
            ' setting both properties.
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELSEQUENCE.RELATEDPROCESS))
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcProcess Then
                Return DirectCast(wrapper, IfcProcess)
            End If
            Return Nothing
        End Get
        Set(value As IfcProcess)
            SetReferencedRow(IFCRELSEQUENCE.RELATEDPROCESS, value.Row)
        End Set
    End Property

    ''' <summary>
    ''' TimeLag : OPTIONAL IfcLagTime
    ''' </summary>
    Public Property TimeLag() As IfcLagTime
        Get
            ' The attribute is optional, so Nothing is a normal result when no lag is recorded.
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELSEQUENCE.TIMELAG))
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcLagTime Then
                Return DirectCast(wrapper, IfcLagTime)
            End If
            Return Nothing
        End Get
        Set(value As IfcLagTime)
            ' value must not be Nothing, since value.Row is read before storing.
            SetReferencedRow(IFCRELSEQUENCE.TIMELAG, value.Row)
        End Set
    End Property

    ''' <summary>
    ''' SequenceType : OPTIONAL IfcSequenceEnum
    ''' </summary>
    Public Property SequenceType() As String
        Get
            ' The enumeration value comes back as a plain String; nothing here checks it against
            ' the allowed values.
            Return GetStringValue(IFCRELSEQUENCE.SEQUENCETYPE)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IFCRELSEQUENCE.SEQUENCETYPE, value)
        End Set
    End Property

    ''' <summary>
    ''' UserDefinedSequenceType : OPTIONAL IfcLabel
    ''' </summary>
    Public Property UserDefinedSequenceType() As String
        Get
            ' Read on its own column, whatever SequenceType holds.
            Return GetStringValue(IFCRELSEQUENCE.USERDEFINEDSEQUENCETYPE)
        End Get
        Set(value As String)
            ' Stored through the same change-checking helper as SequenceType.
            SetStringValueIfChanged(IFCRELSEQUENCE.USERDEFINEDSEQUENCETYPE, value)
        End Set
    End Property

End Class
End Namespace
