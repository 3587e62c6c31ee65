Option Strict Off
Option Explicit On


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' Entity <c>IfcAlarm</c>
''' </summary>
''' 
''' <remarks>
''' IfcAlarm (<see cref="Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcDistributionControlElement"/>)
''' An alarm is a device that signals the existence of a condition or situation that is outside the boundaries of normal expectation or that activates such a signal.
''' </remarks>
Public Class IfcAlarm
    Inherits IfcDistributionControlElement

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcAlarm"/>  from <see cref="DataCube.DataModel.Row"/>
    ''' </summary>
    ''' <param name="row">The row to construct the object from</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcAlarm"/> 
    ''' </summary>
    ''' <param name="model">The model to construct the object in</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(model As DataCube.DataModel.Model)
        ' Uses the base overload for new instances instead of the row one; the table is bound
        ' separately below.
        MyBase.New(True)

        ' The key must match the name under which the model keeps this entity's table.
        Dim table As DataCube.DataModel.Table = model.Tables("Ifc4IfcAlarm")
        SetTable(table, False)
    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Gets or sets the predefined type.
    ''' </summary>
    ''' <value> The predefined type. </value>
    Public Property PredefinedType() As String
        Get
            ' PredefinedType is held as plain text. No enumeration check is made here, so any
            ' string is passed through unchanged.
            Return Me.GetStringValue("PredefinedType")
        End Get
        Set(value As String)
            SetStringValueIfChanged("PredefinedType", value)
        End Set
    End Property

#End Region

End Class
End Namespace
