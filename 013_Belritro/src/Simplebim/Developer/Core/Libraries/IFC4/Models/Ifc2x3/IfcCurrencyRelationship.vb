' Wraps one row of the IfcCurrencyRelationship table as a typed object and exposes the row's
' columns as properties. Each reference property reads the referenced row and asks the shared
' Factory for its wrapper. The property returns that wrapper only when it has the expected type,
' and its setter stores the row behind the given wrapper. ExchangeRate reads and writes a nullable
' Double column directly. An instance either wraps an existing row or, when created from a Model,
' is bound to that model's IfcCurrencyRelationship table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcCurrencyRelationship
        Inherits Ifc2x3Base

        ''' <summary>
        ''' Wraps a row that already exists. No table lookup happens here, so the row is used as it
        ''' is passed in.
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Creates a wrapper and binds it to this class's table in the given model. The table is
        ''' found through the model's Tables by the IfcCurrencyRelationship key.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New()
            Dim table As Table = model.Tables(Tables.IfcCurrencyRelationship)
            Me.SetTable(table, False)
        End Sub

        Public Property RelatingMonetaryUnit As IfcMonetaryUnit
            Get
                Dim re As IfcMonetaryUnit
                Dim w As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcCurrencyRelationship_RelatingMonetaryUnit))
                ' A wrapper of any other type, or no wrapper at all, yields Nothing instead of a
                ' cast error, so callers must test the result.
                If w IsNot Nothing AndAlso TypeOf w Is IfcMonetaryUnit Then
                    re = DirectCast(w, IfcMonetaryUnit)
                Else
                    re = Nothing
                End If
                Return re
            End Get
            Set(value As IfcMonetaryUnit)
                ' value must not be Nothing, because value.Row is read before anything is stored
                ' and Nothing raises a NullReferenceException.
                Me.SetReferencedRow(Columns.IfcCurrencyRelationship_RelatingMonetaryUnit, value.Row)
            End Set
        End Property

        Public Property RelatedMonetaryUnit As IfcMonetaryUnit
            Get
                Dim re As IfcMonetaryUnit
                Dim w As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcCurrencyRelationship_RelatedMonetaryUnit))
                If w IsNot Nothing AndAlso TypeOf w Is IfcMonetaryUnit Then
                    re = DirectCast(w, IfcMonetaryUnit)
                Else
                    re = Nothing
                End If
                Return re
            End Get
            Set(value As IfcMonetaryUnit)
                Me.SetReferencedRow(Columns.IfcCurrencyRelationship_RelatedMonetaryUnit, value.Row)
            End Set
        End Property

        Public Property ExchangeRate As Double?
            Get
                Return Me.GetDoubleValue(Columns.IfcCurrencyRelationship_ExchangeRate)
            End Get
            Set(value As Double?)
                Me.SetDoubleValueIfChanged(Columns.IfcCurrencyRelationship_ExchangeRate, value)
            End Set
        End Property

        Public Property RateDateTime As IfcDateAndTime
            Get
                Dim re As IfcDateAndTime
                Dim w As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcCurrencyRelationship_RateDateTime))
                If w IsNot Nothing AndAlso TypeOf w Is IfcDateAndTime Then
                    re = DirectCast(w, IfcDateAndTime)
                Else
                    re = Nothing
                End If
                Return re
            End Get
            Set(value As IfcDateAndTime)
                Me.SetReferencedRow(Columns.IfcCurrencyRelationship_RateDateTime, value.Row)
            End Set
        End Property

        Public Property RateSource As IfcLibraryInformation
            Get
                Dim re As IfcLibraryInformation
                Dim w As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcCurrencyRelationship_RateSource))
                If w IsNot Nothing AndAlso TypeOf w Is IfcLibraryInformation Then
                    re = DirectCast(w, IfcLibraryInformation)
                Else
                    re = Nothing
                End If
                Return re
            End Get
            Set(value As IfcLibraryInformation)
                Me.SetReferencedRow(Columns.IfcCurrencyRelationship_RateSource, value.Row)
            End Set
        End Property

    End Class

End Namespace
