Namespace DataModelView

    ''' <summary>
    ''' Klasa implementujici objekt (EventArgs) pro argumenty z udalosti ktera znamena pridani ci odebrani klasifikace.
    ''' </summary>
    Public NotInheritable Class TableViewClassificationEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Construktor.
        ''' </summary>
        ''' <param name="classification">Klasifikace ktera je odebrana nebo do ni byla tabulka prirazena.</param>
        ''' <param name="table">Zmenena tabulka.</param>
        ''' <param name="added">Priznak obsahujici informaci zda byla klasifikace pridana ci odebrana.</param>
        Friend Sub New(classification As Identification.ClassificationBase, table As TableView, added As Boolean)
            ' The constructor is Friend, so only this assembly can raise the event. All three
            ' values are fixed here and never change afterwards.
            Me.m_classification = classification
            Me.m_table = table
            Me.m_added = added
        End Sub


        ''' <summary>
        ''' Klasifikace ktera je klasifikaci pridana ci odebrana.
        ''' </summary>
        Public ReadOnly Property Classification As Identification.ClassificationBase
            Get
                Return Me.m_classification
            End Get
        End Property

        ''' <summary>
        ''' Zmenena tabulka.
        ''' </summary>
        Public ReadOnly Property Table As TableView
            Get
                Return Me.m_table
            End Get
        End Property

        ''' <summary>
        ''' Vrati true, pokud byla klasifikace prirazena k tabulce.
        ''' </summary>
        Public ReadOnly Property ClassificationWasAdded As Boolean
            Get
                Return Me.m_added
            End Get
        End Property

        ''' <summary>
        ''' Vrati true pokud byla klasifikace odebrana.
        ''' </summary>
        Public ReadOnly Property ClassificationWasRemoved As Boolean
            Get
                ' Derived as the negation of the added flag. Every event is therefore exactly one
                ' of added or removed, never both and never neither.
                Return ClassificationWasAdded = False
            End Get
        End Property

#Region "Member variables"

        ''' <summary>
        ''' Assigned only in the constructor. The event arguments stay immutable for every handler
        ''' that receives them.
        ''' </summary>
        Private m_classification As Identification.ClassificationBase
        Private m_table As TableView
        Private m_added As Boolean

#End Region

    End Class

End Namespace
