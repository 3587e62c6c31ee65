Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    '''A point defined on a surface, that is not a vertex point of that surface, must be specified using the IfcPointOnSurface entity.
    ''' </summary>
    Public Class IfcPointOnSurface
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

            ' Binds to the IfcPointOnSurface table under the IFC4 module; the name must match the
            ' model's table.
            Dim table As Table = model.Tables("IfcPointOnSurface")
            SetTable(table, False)
        End Sub

#End Region

        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Attribute getters and setters --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Attributes"

        ''' <summary>
        '''The BasisSurface defines the underlying geometry on which the point is defined.
        ''' </summary>
        Public Property BasisSurface() As IfcSurface
            Get
                 Dim result As IfcSurface
                 ' Returns Nothing when nothing is referenced and also when the referenced row
                 ' wraps something other than an IfcSurface, so the two cases look alike to
                 ' callers.
                 Dim wrapper As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("BasisSurface"))
                 If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcSurface Then
                     result = DirectCast(wrapper, IfcSurface)
                 Else
                     result = Nothing
                 End If
                 Return result
            End Get
            Set
                ' value must not be Nothing, because its Row is read unchecked; assigning Nothing
                ' raises a NullReferenceException.
                Me.SetReferencedRow("BasisSurface", value.Row)
            End Set
        End Property

        ''' <summary>
        '''PointParameterU is the first of a pair of parameters on the parametric definition of the BasisSurface. See also IfcSurface.
        ''' </summary>
        Public Property PointParameterU() As Double?
            Get
                 ' U and V are stored in separate columns and are read and written on their own,
                 ' so one can hold a value while the other is Nothing.
                 Return Me.GetDoubleValue("PointParameterU")
            End Get
            Set
                Me.SetDoubleValueIfChanged("PointParameterU", value)
            End Set
        End Property

        ''' <summary>
        '''PointParameterV is the second of a pair of parameters on the parametric definition of the BasisSurface. See also IfcSurface.
        ''' </summary>
        Public Property PointParameterV() As Double?
            Get
                 ' No check against the surface's parametric range is done here.
                 Return Me.GetDoubleValue("PointParameterV")
            End Get
            Set
                Me.SetDoubleValueIfChanged("PointParameterV", value)
            End Set
        End Property

#End Region
    End Class
End Namespace
