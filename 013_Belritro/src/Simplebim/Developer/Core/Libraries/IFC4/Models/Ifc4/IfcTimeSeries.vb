' Abstract base for time-series wrappers that maps seven string columns and one referenced row
' onto properties. Each string goes through GetStringValue and SetStringValueIfChanged under its
' own column key. Neither constructor binds a table, so subclasses supply it.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcTimeSeries
    Inherits Ifc4Base
    
    Protected Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    ''' <summary>
    ''' The flag is ignored and no MyBase call is written, so Ifc4Base's parameterless constructor
    ''' runs. The Boolean only tells this overload apart from the row one.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
    End Sub
    
    Public Property Name As String
        Get
            Return Me.GetStringValue("NM")
        End Get
        Set
            Me.SetStringValueIfChanged("NM", value)
        End Set
    End Property
    
    Public Property Description As String
        Get
            Return Me.GetStringValue("DSCRPTN")
        End Get
        Set
            Me.SetStringValueIfChanged("DSCRPTN", value)
        End Set
    End Property
    
    ''' <summary>
    ''' Start and end are kept as unparsed strings, so no order between them is checked here.
    ''' </summary>
    Public Property StartTime As String
        Get
            Return Me.GetStringValue("STRTM")
        End Get
        Set
            Me.SetStringValueIfChanged("STRTM", value)
        End Set
    End Property
    
    Public Property EndTime As String
        Get
            Return Me.GetStringValue("ENDTM")
        End Get
        Set
            Me.SetStringValueIfChanged("ENDTM", value)
        End Set
    End Property
    
    Public Property TimeSeriesDataType As String
        Get
            Return Me.GetStringValue("TMSRSDT")
        End Get
        Set
            Me.SetStringValueIfChanged("TMSRSDT", value)
        End Set
    End Property
    
    Public Property DataOrigin As String
        Get
            Return Me.GetStringValue("DT_ORGN")
        End Get
        Set
            Me.SetStringValueIfChanged("DT_ORGN", value)
        End Set
    End Property
    
    Public Property UserDefinedDataOrigin As String
        Get
            Return Me.GetStringValue("UD_ORGN")
        End Get
        Set
            Me.SetStringValueIfChanged("UD_ORGN", value)
        End Set
    End Property
    
    Public Property Unit As Ifc4Base
        Get
            ' Returns the untyped wrapper for the row in column "UNT", so callers must test its
            ' concrete type. The setter needs a non-Nothing value because it reads value.Row.
            Return Factory.GetWrapper(Me.GetReferencedRow("UNT"))
        End Get
        Set
            Me.SetReferencedRow("UNT", value.Row)
        End Set
    End Property
End Class
End Namespace
