Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application.IfcToDc.Constants

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcClassification
    Inherits IfcExternalInformation

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        ' Wraps a row that already exists. No table lookup is done on this path.
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        ' The Boolean constructor chain does not bind a row. The table is attached only after the
        ' base constructor has returned.
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        ' The table is taken from the model's Tables by userId and then handed to SetTable.
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

    ''' <summary>
    ''' Each property maps one attribute id to a string cell of the wrapped row. The getter reads it
    ''' and the setter goes through SetStringValueIfChanged.
    ''' </summary>
    Public Property Source As String
        Get
            Return GetStringValue(sourceId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(sourceId, value)
        End Set
    End Property

    Public Property Edition As String
        Get
            Return GetStringValue(editionId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(editionId, value)
        End Set
    End Property

    ''' <summary>
    ''' Held as a string rather than a date type. No format is checked here.
    ''' </summary>
    Public Property EditionDate As String
        Get
            Return GetStringValue(editionDateId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(editionDateId, value)
        End Set
    End Property

    Public Property Name As String
        Get
            Return GetStringValue(nameId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(nameId, value)
        End Set
    End Property

    Public Property Description As String
        Get
            Return GetStringValue(descriptionId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(descriptionId, value)
        End Set
    End Property

    Public Property Location As String
        Get
            Return GetStringValue(locationId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(locationId, value)
        End Set
    End Property

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcClassificationReference
    Inherits IfcExternalReference

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        ' Same generation sequence as the other classes: base constructor without a row, then the
        ' table from the model by userId.
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

    ''' <summary>
    ''' Typed as Ifc4Base because the referenced row may wrap any entity type. Callers must check or
    ''' cast the result themselves.
    ''' </summary>
    Public Property ReferencedSource As Ifc4Base
        Get
            Return Factory.GetWrapper(GetReferencedRow(referencedSourceId))
        End Get
        Set(value As Ifc4Base)
            ' The value must not be Nothing, because its Row is read before the reference is
            ' stored.
            SetReferencedRow(referencedSourceId, value.Row)
        End Set
    End Property

    Public Property Description As String
        Get
            Return GetStringValue(descriptionId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(descriptionId, value)
        End Set
    End Property

    Public Property Sort As String
        Get
            Return GetStringValue(sortId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(sortId, value)
        End Set
    End Property

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcClosedShell
    Inherits IfcConnectedFaceSet

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        ' This class declares no properties of its own. Every attribute it exposes comes from
        ' IfcConnectedFaceSet.
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcCoil
    Inherits IfcEnergyConversionDevice

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

    ''' <summary>
    ''' Stored as a plain string. No check against a set of allowed values is made in this class.
    ''' </summary>
    Public Property PredefinedType As String
        Get
            Return GetStringValue(predefinedTypeId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(predefinedTypeId, value)
        End Set
    End Property

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcCoilType
    Inherits IfcEnergyConversionDeviceType

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

    Public Property PredefinedType As String
        Get
            Return GetStringValue(predefinedTypeId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(predefinedTypeId, value)
        End Set
    End Property

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcColourRgb
    Inherits IfcColourSpecification

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

    ''' <summary>
    ''' Nullable, so a channel with no value is read and written as Nothing instead of a number.
    ''' </summary>
    Public Property Red As System.Nullable(Of Double)
        Get
            Return GetDoubleValue(redId)
        End Get
        Set(value As System.Nullable(Of Double))
            SetDoubleValueIfChanged(redId, value)
        End Set
    End Property

    Public Property Green As System.Nullable(Of Double)
        Get
            Return GetDoubleValue(greenId)
        End Get
        Set(value As System.Nullable(Of Double))
            SetDoubleValueIfChanged(greenId, value)
        End Set
    End Property

    Public Property Blue As System.Nullable(Of Double)
        Get
            Return GetDoubleValue(blueId)
        End Get
        Set(value As System.Nullable(Of Double))
            SetDoubleValueIfChanged(blueId, value)
        End Set
    End Property

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcColourRgbList
    Inherits IfcPresentationItem

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

    ''' <summary>
    ''' The list setter calls SetDoubleValueList, not an IfChanged variant like the scalar
    ''' properties use.
    ''' </summary>
    Public Property ColourList As List(Of Double)
        Get
            Return GetDoubleValueList(colourListId)
        End Get
        Set(value As List(Of Double))
            SetDoubleValueList(colourListId, value)
        End Set
    End Property

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public MustInherit Class IfcColourSpecification
    Inherits IfcPresentationItem

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Protected Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="dummy">dummy value for constructor overloading.</param>
    Protected Sub New(ByVal dummy As Boolean)
        ' Protected, so only subclasses can construct this class. The flag is passed upward so a
        ' subclass generation constructor can reach the base without a row.
        MyBase.New(dummy)
    End Sub

    Public Property Name As String
        Get
            Return GetStringValue(nameId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(nameId, value)
        End Set
    End Property

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcColumn
    Inherits IfcBuildingElement

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="dummy">dummy value for constructor overloading.</param>
    Protected Sub New(ByVal dummy As Boolean)
        ' This protected pass-through lets IfcColumnStandardCase call MyBase.New(True). Without it
        ' that call has no Boolean overload to resolve to.
        MyBase.New(dummy)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

    Public Property PredefinedType As String
        Get
            Return GetStringValue(predefinedTypeId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(predefinedTypeId, value)
        End Set
    End Property

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcColumnStandardCase
    Inherits IfcColumn

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        ' Declares no properties of its own. Values are read and written through the IfcColumn
        ' members, including PredefinedType.
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcColumnType
    Inherits IfcBuildingElementType

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

    Public Property PredefinedType As String
        Get
            Return GetStringValue(predefinedTypeId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(predefinedTypeId, value)
        End Set
    End Property

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcCommunicationsAppliance
    Inherits IfcFlowTerminal

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

    Public Property PredefinedType As String
        Get
            Return GetStringValue(predefinedTypeId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(predefinedTypeId, value)
        End Set
    End Property

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcCommunicationsApplianceType
    Inherits IfcFlowTerminalType

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

    Public Property PredefinedType As String
        Get
            Return GetStringValue(predefinedTypeId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(predefinedTypeId, value)
        End Set
    End Property

End Class
''' <summary>
''' Definition of Ifc4 model classes. 
''' </summary>
Public Class IfcComplexProperty
    Inherits IfcProperty

    ''' <summary>
    ''' Standard constructor based on DataRow. 
    ''' </summary>
    ''' <param name="row">Row of the data</param>
    Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Standard constructor for data generation
    ''' </summary>
    ''' <param name="model">Model, in which to generate data</param>
    Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tab As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
        tab = model.Tables.Item(userId)
        SetTable(tab, False)
    End Sub

    ''' <summary>
    ''' UsageName is a plain string attribute, stored independently of the HasProperties list.
    ''' </summary>
    Public Property UsageName As String
        Get
            Return GetStringValue(usageNameId)
        End Get
        Set(value As String)
            SetStringValueIfChanged(usageNameId, value)
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new list from the stored row references. Adding to or removing from the
    ''' returned list does not change the model; assign a list back through the setter to store a
    ''' change.
    ''' </summary>
    Public Property HasProperties As List(Of IfcProperty)
        Get
            Dim res As New List(Of IfcProperty)
            Dim wrappers As List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            wrappers = GetReferencedRowList(hasPropertiesId)
            Dim wrap As Ifc4Base
            ' A missing or empty reference list gives an empty list, never Nothing.
            If Not wrappers Is Nothing AndAlso wrappers.Count > 0 Then
                For Each w In wrappers
                    wrap = Factory.GetWrapper(w)
                    ' Rows whose wrapper is Nothing or not an IfcProperty are skipped, so the
                    ' result can hold fewer items than there are stored references.
                    If Not wrap Is Nothing AndAlso TypeOf wrap Is IfcProperty Then
                        res.Add(DirectCast(wrap, IfcProperty))
                    End If
                Next
            End If

            Return res
        End Get
        Set(value As List(Of IfcProperty))
            ' The setter replaces the whole reference list with the rows of the given items, in
            ' the order given.
            Dim wrappers As New List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            ' The list must not be Nothing, and no item in it may be Nothing, because each item's
            ' Row is read.
            For Each w In value
                wrappers.Add(w.Row)
            Next
            SetReferencedRowList(hasPropertiesId, wrappers)
        End Set
    End Property

End Class
End Namespace
