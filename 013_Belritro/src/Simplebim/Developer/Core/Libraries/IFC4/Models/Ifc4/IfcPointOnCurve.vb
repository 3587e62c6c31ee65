Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    '''A point defined on a curve, that is not a vertex point of that curve, must be specified using the IfcPointOnCurve entity.
    ''' </summary>
    Public Class IfcPointOnCurve
        Inherits IfcPoint


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="model">A model, which is default table container</param>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)

            ' Binds to the IfcPointOnCurve table under the IFC4 module; the name must match the
            ' model's table.
            Dim table As Table = model.Tables("IfcPointOnCurve")
            SetTable(table, False)
        End Sub

#End Region

        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Attribute getters and setters --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Attributes"

        ''' <summary>
        '''The BasisCurve defines the underlying geometry on which the point is defined.
        ''' </summary>
        Public Property BasisCurve() As IfcCurve
            Get
                 Dim result As IfcCurve
                 ' Returns Nothing both when no row is referenced and when the referenced row
                 ' wraps something other than an IfcCurve, so Nothing does not prove the attribute
                 ' is unset.
                 Dim wrapper As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("BasisCurve"))
                 If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCurve Then
                     result = DirectCast(wrapper, IfcCurve)
                 Else
                     result = Nothing
                 End If
                 Return result
            End Get
            Set
                ' value must not be Nothing, because its Row is read without a check; assigning
                ' Nothing raises a NullReferenceException.
                Me.SetReferencedRow("BasisCurve", value.Row)
            End Set
        End Property

        ''' <summary>
        '''The PointParameter is a parameter on the parametric definition of the BasisCurve. See also IfcCurve.
        ''' </summary>
        Public Property PointParameter() As Double?
            Get
                 ' Nullable, so callers must handle a missing parameter. No check against the
                 ' parametric range of BasisCurve is done here.
                 Return Me.GetDoubleValue("PointParameter")
            End Get
            Set
                Me.SetDoubleValueIfChanged("PointParameter", value)
            End Set
        End Property

#End Region
    End Class
End Namespace
