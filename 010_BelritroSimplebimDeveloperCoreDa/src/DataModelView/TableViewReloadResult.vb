Imports System.Collections.ObjectModel

Namespace DataModelView

    ''' <summary>
    ''' Informace o vysledku aktualizace vnitrniho nastaveni tabulky
    ''' </summary>
    Public NotInheritable Class TableViewReloadResult
        ''' <summary>
        ''' Construktor.
        ''' </summary>
        ''' <param name="resultInternal">Interni struktura</param>
        Friend Sub New(ByVal resultInternal As TableViewsSubscriberInfo)
            MyBase.New()
            ' Each property reads from this internal result on every call, so the values always
            ' reflect it.
            Me.m_resultInternal = resultInternal
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Vrati klic tabulky ktera je duvodem tohoto vysledku.
        ''' </summary>
        Public ReadOnly Property TableKey As Identification.TableKey
            Get
                Return Me.m_resultInternal.TableKey
            End Get
        End Property

        ''' <summary>
        ''' Seznam radku ktere jsou nove vlozene do nastaveni.
        ''' </summary>
        Public ReadOnly Property AddedToScopeRows As ReadOnlyCollection(Of Identification.RowKey)
            Get
                ' A new read-only wrapper is built on each read. Callers cannot add or remove rows
                ' through it, so they should cache it if they read it repeatedly.
                Return Me.m_resultInternal.AddedRows.AsReadOnly
            End Get
        End Property

        ''' <summary>
        ''' Seznam radku ktere byly odebrany z nastaveni.
        ''' </summary>
        Public ReadOnly Property RemovedFromScopeRows As ReadOnlyCollection(Of Identification.RowKey)
            Get
                Return Me.m_resultInternal.OmittedRows.AsReadOnly
            End Get
        End Property

        ''' <summary>
        ''' Seznam radku ktere i po dokonceni zustali ve vnejsim rozsahu.
        ''' </summary>
        Public ReadOnly Property RemainingInScopeRows As ReadOnlyCollection(Of Identification.RowKey)
            Get
                ' Rows that were in scope before the reload and are still in scope after it. This
                ' is distinct from the added and removed lists.
                Return Me.m_resultInternal.RemainingRows.AsReadOnly
            End Get
        End Property

#End Region

#Region "MemberVariables"
        Private m_resultInternal As TableViewsSubscriberInfo

#End Region

    End Class

End Namespace
