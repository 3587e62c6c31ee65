Public Class CopyrightInfo

    ''' <summary>
    ''' These keys must stay lowercase, because SetItem lowercases and trims the incoming key before
    ''' matching; for example " Author Email " becomes "author email" and matches Key_AuthorEmail.
    ''' </summary>
    Public Const Key_Author As String = "author"
    Public Const Key_AuthorAddress As String = "author address"
    Public Const Key_AuthorEmail As String = "author email"
    Public Const Key_AuthorPhone As String = "author phone"
    Public Const Key_AuthorizedUses As String = "authorized uses"
    Public Const Key_AuthorizedUseContext As String = "authorized use context"
    Public Const Key_AuthorizedUsers As String = "authorized users"
    Public Const Key_Contract As String = "contract"
    Public Const Key_ValidityPeriod As String = "validity period"

    ''' <summary>
    ''' The model passed to the constructor; Commit runs its command list against this same model.
    ''' </summary>
    Private _model As Developer.Core.DataCube.DataModel.Model

    ''' <summary>
    ''' Resolved once in the constructor and used to index the model's tables, so Load and Commit
    ''' always work on the table found at construction time.
    ''' </summary>
    Private _ifcProjectTableIdentity As Developer.Core.DataCube.Identification.SemanticIdentity
    Private _ifcProjectTable As Developer.Core.DataCube.DataModel.Table

    ' IFC COPYRIGHT PROPERTIES
    Private _authorIdentity As Developer.Core.DataCube.Identification.IdentityBase
    ''' <summary>
    ''' Like the author identity above, each identity's Key names the cell Load reads, and the
    ''' identity itself names the column that Commit adds and writes.
    ''' </summary>
    Private _authorAddressIdentity As Developer.Core.DataCube.Identification.IdentityBase
    Private _authorEmailIdentity As Developer.Core.DataCube.Identification.IdentityBase
    Private _authorPhoneIdentity As Developer.Core.DataCube.Identification.IdentityBase
    Private _authorizedUsesIdentity As Developer.Core.DataCube.Identification.IdentityBase
    Private _authorizedUseContextIdentity As Developer.Core.DataCube.Identification.IdentityBase
    Private _authorizedUsersIdentity As Developer.Core.DataCube.Identification.IdentityBase
    Private _contractIdentity As Developer.Core.DataCube.Identification.IdentityBase
    Private _validityPeriodIdentity As Developer.Core.DataCube.Identification.IdentityBase

    ''' <summary>
    ''' These hold Nothing until Load or a setter assigns them; Commit sends whatever they hold at
    ''' that moment.
    ''' </summary>
    Private _author As String
    Private _authorAddress As String
    Private _authorEmail As String
    Private _authorPhone As String
    Private _authorizedUses As String
    Private _authorizedUseContext As String
    Private _authorizedUsers As String
    Private _contract As String
    Private _validityPeriod As String

    ''' <summary>
    ''' Looks up the project table and the IFC copyright property identities of the model.
    ''' </summary>
    Public Sub New(model As Developer.Core.DataCube.DataModel.Model)
        _model = model
        _ifcProjectTableIdentity = Developer.Core.Libraries.DC.Identities.GetIdentity(Developer.Core.Libraries.DC.Identities.KEY_TABLE_PROJECT, model)
        _authorIdentity = Developer.Core.Libraries.DC.Identities.GetIdentity(Developer.Core.Libraries.DC.Identities.KEY_COPYRIGHTOWNER, model)
        _authorAddressIdentity = Developer.Core.Libraries.DC.Identities.GetIdentity(Developer.Core.Libraries.DC.Identities.KEY_COPYRIGHTADDRESS, model)
        _authorEmailIdentity = Developer.Core.Libraries.DC.Identities.GetIdentity(Developer.Core.Libraries.DC.Identities.KEY_COPYRIGHTEMAIL, model)
        _authorPhoneIdentity = Developer.Core.Libraries.DC.Identities.GetIdentity(Developer.Core.Libraries.DC.Identities.KEY_COPYRIGHTPHONE, model)
        _authorizedUsesIdentity = Developer.Core.Libraries.DC.Identities.GetIdentity(Developer.Core.Libraries.DC.Identities.KEY_COPYRIGHTALLOWEDUSAGE, model)
        _authorizedUseContextIdentity = Developer.Core.Libraries.DC.Identities.GetIdentity(Developer.Core.Libraries.DC.Identities.KEY_COPYRIGHTCONTEXT, model)
        _authorizedUsersIdentity = Developer.Core.Libraries.DC.Identities.GetIdentity(Developer.Core.Libraries.DC.Identities.KEY_COPYRIGHTUSER, model)
        _contractIdentity = Developer.Core.Libraries.DC.Identities.GetIdentity(Developer.Core.Libraries.DC.Identities.KEY_COPYRIGHTCONTRACT, model)
        _validityPeriodIdentity = Developer.Core.Libraries.DC.Identities.GetIdentity(Developer.Core.Libraries.DC.Identities.KEY_COPYRIGHTVALIDITYPERIOD, model)
        ' The table is indexed by the project table identity, so this lookup must stay after that
        ' identity is resolved.
        _ifcProjectTable = model.Tables(_ifcProjectTableIdentity)
    End Sub

    ''' <summary>
    ''' Discards any unsaved edits: every field is first reset to the empty string, so values set
    ''' before Load are lost even if the row lacks a cell for them.
    ''' </summary>
    Public Sub Load()
        ' INITIALIZE COPYRIGHT PROPERTIES
        _author = String.Empty
        _authorAddress = String.Empty
        _authorEmail = String.Empty
        _authorPhone = String.Empty
        _authorizedUses = String.Empty
        _authorizedUseContext = String.Empty
        _authorizedUsers = String.Empty
        _contract = String.Empty
        _validityPeriod = String.Empty


        ' LOAD COPYRIGHT PROPERTIES VALUES
        For Each IfcProjectRow In _ifcProjectTable.Rows
            ' Each call gives the field for one identity's key as the target of the read; the
            ' calls' results are not checked.
            IfcProjectRow.Helper.TryGetString(_authorIdentity.Key, _author)
            IfcProjectRow.Helper.TryGetString(_authorAddressIdentity.Key, _authorAddress)
            IfcProjectRow.Helper.TryGetString(_authorEmailIdentity.Key, _authorEmail)
            IfcProjectRow.Helper.TryGetString(_authorPhoneIdentity.Key, _authorPhone)
            IfcProjectRow.Helper.TryGetString(_authorizedUsesIdentity.Key, _authorizedUses)
            IfcProjectRow.Helper.TryGetString(_authorizedUseContextIdentity.Key, _authorizedUseContext)
            IfcProjectRow.Helper.TryGetString(_contractIdentity.Key, _contract)
            IfcProjectRow.Helper.TryGetString(_authorizedUsersIdentity.Key, _authorizedUsers)
            IfcProjectRow.Helper.TryGetString(_validityPeriodIdentity.Key, _validityPeriod)
            ' Only the first row is read, because the loop leaves after one pass. An empty table
            ' leaves all nine fields at the empty string set above.
            Exit For
        Next

    End Sub

    ''' <summary>
    ''' Builds one command list and hands it to the command engine. withUndo selects whether the
    ''' list runs inside an undo scope.
    ''' </summary>
    Public Sub Commit(withUndo As Boolean)
        Dim cmds As List(Of Developer.Core.DataCube.Commands.CommandBase)

        Dim ifcProjectRow As Developer.Core.DataCube.DataModel.Row

        cmds = New List(Of Developer.Core.DataCube.Commands.CommandBase)
        ' One AddColumn per field, each a String column with Single aggregation. These are queued
        ' ahead of every cell write, so a field's column is in the list before its value.
        cmds.Add(New Developer.Core.DataCube.Commands.AddColumn(_ifcProjectTable, _authorIdentity, Developer.Core.DataCube.DataModel.Columns.ColumnType.String, Developer.Core.DataCube.AggregationType.Single))
        cmds.Add(New Developer.Core.DataCube.Commands.AddColumn(_ifcProjectTable, _authorizedUsesIdentity, Developer.Core.DataCube.DataModel.Columns.ColumnType.String, Developer.Core.DataCube.AggregationType.Single))
        cmds.Add(New Developer.Core.DataCube.Commands.AddColumn(_ifcProjectTable, _validityPeriodIdentity, Developer.Core.DataCube.DataModel.Columns.ColumnType.String, Developer.Core.DataCube.AggregationType.Single))
        cmds.Add(New Developer.Core.DataCube.Commands.AddColumn(_ifcProjectTable, _authorAddressIdentity, Developer.Core.DataCube.DataModel.Columns.ColumnType.String, Developer.Core.DataCube.AggregationType.Single))
        cmds.Add(New Developer.Core.DataCube.Commands.AddColumn(_ifcProjectTable, _authorEmailIdentity, Developer.Core.DataCube.DataModel.Columns.ColumnType.String, Developer.Core.DataCube.AggregationType.Single))
        cmds.Add(New Developer.Core.DataCube.Commands.AddColumn(_ifcProjectTable, _authorPhoneIdentity, Developer.Core.DataCube.DataModel.Columns.ColumnType.String, Developer.Core.DataCube.AggregationType.Single))
        cmds.Add(New Developer.Core.DataCube.Commands.AddColumn(_ifcProjectTable, _authorizedUsersIdentity, Developer.Core.DataCube.DataModel.Columns.ColumnType.String, Developer.Core.DataCube.AggregationType.Single))
        cmds.Add(New Developer.Core.DataCube.Commands.AddColumn(_ifcProjectTable, _authorizedUseContextIdentity, Developer.Core.DataCube.DataModel.Columns.ColumnType.String, Developer.Core.DataCube.AggregationType.Single))
        cmds.Add(New Developer.Core.DataCube.Commands.AddColumn(_ifcProjectTable, _contractIdentity, Developer.Core.DataCube.DataModel.Columns.ColumnType.String, Developer.Core.DataCube.AggregationType.Single))

        ' Values are written only to the first row, matching the row Load reads from.
        ifcProjectRow = _ifcProjectTable.Rows.First

        ' Returning here skips the engine calls, so when there is no first row neither the columns
        ' nor the values reach the model.
        If ifcProjectRow Is Nothing Then
            Exit Sub
        End If

        ' The values come through the public properties, so they reflect Load, SetItem or direct
        ' setters. A field still holding Nothing is passed as Nothing.
        cmds.Add(New Developer.Core.DataCube.Commands.SetCellValuesString(_ifcProjectTable, _authorIdentity, ifcProjectRow, Author))
        cmds.Add(New Developer.Core.DataCube.Commands.SetCellValuesString(_ifcProjectTable, _authorAddressIdentity, ifcProjectRow, AuthorAddress))
        cmds.Add(New Developer.Core.DataCube.Commands.SetCellValuesString(_ifcProjectTable, _authorEmailIdentity, ifcProjectRow, AuthorEmail))
        cmds.Add(New Developer.Core.DataCube.Commands.SetCellValuesString(_ifcProjectTable, _authorPhoneIdentity, ifcProjectRow, AuthorPhone))
        cmds.Add(New Developer.Core.DataCube.Commands.SetCellValuesString(_ifcProjectTable, _authorizedUsesIdentity, ifcProjectRow, AuthorizedUses))
        cmds.Add(New Developer.Core.DataCube.Commands.SetCellValuesString(_ifcProjectTable, _authorizedUseContextIdentity, ifcProjectRow, AuthorizedUseContext))
        cmds.Add(New Developer.Core.DataCube.Commands.SetCellValuesString(_ifcProjectTable, _contractIdentity, ifcProjectRow, Contract))
        cmds.Add(New Developer.Core.DataCube.Commands.SetCellValuesString(_ifcProjectTable, _authorizedUsersIdentity, ifcProjectRow, AuthorizedUsers))
        cmds.Add(New Developer.Core.DataCube.Commands.SetCellValuesString(_ifcProjectTable, _validityPeriodIdentity, ifcProjectRow, ValidityPeriod))

        ' Begin and End bracket the single DoModelCommandsWithUndo call, so the whole list of
        ' column and cell commands falls inside one undo scope.
        If withUndo Then
            Developer.Core.DataCube.Commands.CommandEngine.Create().BeginUndoScope()
            Developer.Core.DataCube.Commands.CommandEngine.Create().DoModelCommandsWithUndo(_model, cmds)
            Developer.Core.DataCube.Commands.CommandEngine.Create().EndUndoScope()
        Else
            Developer.Core.DataCube.Commands.CommandEngine.Create().DoModelCommands(_model, cmds)
        End If

    End Sub

    ''' <summary>
    ''' Empty or Nothing values are ignored, so SetItem can fill a field but never clear it; use the
    ''' property setter to blank a field. The key must not be Nothing, since ToLower is called on
    ''' it. Unknown keys match no Case and change nothing. Example: SetItem(" Contract ", "C-12")
    ''' normalizes the key to "contract" and sets the contract field, while a later
    ''' SetItem("contract", "") leaves "C-12" in place.
    ''' </summary>
    Public Sub SetItem(key As String, value As String)
        If String.IsNullOrEmpty(value) Then
            Exit Sub
        End If

        Select Case key.ToLower().Trim()

            Case Key_Author
                _author = value

            Case Key_AuthorAddress
                _authorAddress = value

            Case Key_AuthorEmail

                _authorEmail = value

            Case Key_AuthorPhone
                _authorPhone = value

            Case Key_AuthorizedUses
                _authorizedUses = value

            Case Key_AuthorizedUseContext
                _authorizedUseContext = value

            Case Key_AuthorizedUsers
                _authorizedUsers = value

            Case Key_Contract
                _contract = value

            Case Key_ValidityPeriod
                _validityPeriod = value

        End Select
    End Sub

    ''' <summary>
    ''' Returns the model given to the constructor.
    ''' </summary>
    ReadOnly Property Model As Developer.Core.DataCube.DataModel.Model
        Get
            Return _model
        End Get
    End Property

    ''' <summary>
    ''' Unlike SetItem, the setter stores any value, including empty or Nothing. The change stays in
    ''' memory until Commit writes it to the first project row.
    ''' </summary>
    Public Property Author() As String
        Get
            Return _author
        End Get
        Set(value As String)
            _author = value
        End Set
    End Property

    Public Property AuthorAddress() As String
        Get
            Return _authorAddress
        End Get
        Set(value As String)
            _authorAddress = value
        End Set
    End Property

    Public Property AuthorEmail() As String
        Get
            Return _authorEmail
        End Get
        Set(value As String)
            _authorEmail = value
        End Set
    End Property

    Public Property AuthorPhone() As String
        Get
            Return _authorPhone
        End Get
        Set(value As String)
            _authorPhone = value
        End Set
    End Property

    Public Property AuthorizedUses() As String
        Get
            Return _authorizedUses
        End Get
        Set(value As String)
            _authorizedUses = value
        End Set
    End Property

    Public Property AuthorizedUseContext() As String
        Get
            Return _authorizedUseContext
        End Get
        Set(value As String)
            _authorizedUseContext = value
        End Set
    End Property

    Public Property AuthorizedUsers() As String
        Get
            Return _authorizedUsers
        End Get
        Set(value As String)
            _authorizedUsers = value
        End Set
    End Property

    Public Property Contract() As String
        Get
            Return _contract
        End Get
        Set(value As String)
            _contract = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as plain text; no parsing or format check is applied before Commit writes it.
    ''' </summary>
    Public Property ValidityPeriod() As String
        Get
            Return _validityPeriod
        End Get
        Set(value As String)
            _validityPeriod = value
        End Set
    End Property

End Class
