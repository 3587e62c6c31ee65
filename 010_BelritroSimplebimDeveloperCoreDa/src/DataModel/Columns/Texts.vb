' Written for the build: Belritro.Simplebim.Developer.Texts, the texts the measure and mixed columns
' show (no resource file holds them): plain wording made from each name.
Namespace Global.Belritro.Simplebim.Developer

    Friend NotInheritable Class Texts

        Friend Shared ReadOnly Property No_Unit As String
            Get
                Return "No unit"
            End Get
        End Property

        Friend Shared ReadOnly Property RowHeaderColumns_CannotConvertUnit As String
            Get
                Return "Cannot convert the unit of the column."
            End Get
        End Property

        Friend Shared ReadOnly Property En_Column_MeasureValue_Ex As String
            Get
                Return "Measure value"
            End Get
        End Property

        Friend Shared ReadOnly Property EN_Column_Mixed_Ex As String
            Get
                Return "Mixed"
            End Get
        End Property

    End Class

End Namespace
