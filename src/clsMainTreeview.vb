' Builds and keeps the main navigation tree for one session: top-level nodes for the mandate, its
' status, the Datev or Addison import, the SELVEVEL export and the settings. Each node carries a
' NodeTagInfo holding the form and data object it stands for. Build first records which form and
' control were active, closes and disposes every form of the old tree, and rebuilds the nodes from
' the session's mandate settings. It then reselects the node whose new form has the recorded name
' and refocuses the recorded control. GetNode finds nodes by form name, Unload disposes forms
' while keeping the nodes, and the session is held WithEvents so a mandate change renames the root
' node.
Imports SELVEVEL.frmDatevOPs
Imports SELVEVEL.frmAddisonOPs

''' <summary>
''' Every node is expected to carry a NodeTagInfo in its Tag, because RemoveForms, Unload and the
''' restore step in Build cast Tag to that type.
''' </summary>
Friend Class clsMainTreeview
    Inherits TreeView

    ''' <summary>
    ''' Replaced on every Build call, including by Nothing, which also detaches the
    ''' MandateSettingsChanged handler from the previous session.
    ''' </summary>
    Private WithEvents _Session As clsSELVEVELSession = Nothing

    Private _ObjectIDCounter As Integer = -1

    Private _RootInfoNode As TreeNode = Nothing

    Private _TransactionDataNode As TreeNode = Nothing

    ''' <summary>
    ''' Set for the duration of Build; a Build call made while it is True does nothing at all, not
    ''' even clearing the tree.
    ''' </summary>
    Private _TreeIsBuilding As Boolean = False


    ''' <summary>
    ''' Links a node to its description, its area type, the object whose data it shows and the form
    ''' created for it. Form is writable so that RemoveForms and Unload can set it to Nothing after
    ''' disposing it.
    ''' </summary>
    Friend Class NodeTagInfo

        ''' <summary>
        ''' Values are grouped by area: 10s for the SELVEVEL export, 20s Datev, 30s Addison, 60 and
        ''' above settings. Header marks a grouping node that has no form.
        ''' </summary>
        Friend Enum NodeTypes

            Info = 1
            Header = 2
            DFBOP = 10
            SELVEVELDebtor = 11
            DFBOPExportBalance = 12
            DFBOPsSended = 13
            SELVEVELObligos = 14
            DatevOP = 20
            DatevNotSellableOP = 21
            DatevDebtor = 22
            DatevNotSellableDebtor = 23
            AddisonOP = 30
            AddisonNotSellableOP = 31
            AddisonDebtor = 32
            AddisonNotSellableDebtor = 33
            MandateSettings = 60
            DatevSettings = 70
            AddisonSettings = 80
            BankAccounts = 100
            CashAccounts = 110
            RevenueAccounts = 120
            IncludedAccounts = 130
            KnockAccounts = 140

        End Enum

        Private _NodeType As NodeTypes = Nothing


        Private _Description As String = ""

        Private _Form As Form = Nothing

        Private _LogicObject As Object = Nothing

        ''' <summary>
        ''' The form passed in is owned by the tag from then on; RemoveForms and Unload close and
        ''' dispose it. LogicObject cannot change after construction.
        ''' </summary>
        Public Sub New(ByVal Description As String,
                       ByVal NodeType As NodeTypes,
                       ByVal LogicObjekt As Object,
                       ByVal Form As Form)

            _Description = Description
            _NodeType = NodeType
            _Form = Form
            _LogicObject = LogicObjekt

        End Sub

        Friend Property Description() As String

            Get

                Return _Description

            End Get
            Set(ByVal value As String)

                _Description = value

            End Set
        End Property

        Friend Property NodeType() As NodeTypes

            Get

                Return _NodeType

            End Get
            Set(ByVal value As NodeTypes)

                _NodeType = value

            End Set
        End Property

        Friend Property Form() As Form

            Get

                Return _Form

            End Get
            Set(ByVal value As Form)

                _Form = value

            End Set
        End Property

        Public ReadOnly Property LogicObject() As Object

            Get

                Return _LogicObject

            End Get

        End Property

    End Class

    Friend Sub New()

        ' HideSelection False keeps the selected node highlighted while focus is in the form shown
        ' for it.
        MyBase.HideSelection = False

        MyBase.Font = New System.Drawing.Font("Segoe UI", 9)

        MyBase.BorderStyle = BorderStyle.None

    End Sub

    ''' <summary>
    ''' With a Nothing session, the old forms are still disposed and all nodes removed, and nothing
    ''' is built. All forms are created at once here, one per node with a form, rather than when a
    ''' node is first selected.
    ''' </summary>
    Friend Sub Build(ByVal Session As clsSELVEVELSession)

        Dim booOk As Boolean = True
        Dim strSelectedNodeFormName As String = ""
        Dim strSelectedControlName As String = ""

        If _TreeIsBuilding Then

            booOk = False

        End If

        If booOk Then

            _TreeIsBuilding = True

            _Session = Session

            ' zunächst den Treeview als valides Objekt
            ' komplett komplett zurücksetzen 

            '################################################################
            ' selektierte Node mit Formularnahmen ermitteln

            If Me.SelectedNode IsNot Nothing AndAlso TypeOf Me.SelectedNode.Tag Is NodeTagInfo Then

                Dim tagNodeTagInfo As NodeTagInfo = CType(Me.SelectedNode.Tag, NodeTagInfo)

                If tagNodeTagInfo.Form IsNot Nothing Then

                    strSelectedNodeFormName = tagNodeTagInfo.Form.Name

                    If tagNodeTagInfo.Form.ActiveControl IsNot Nothing Then

                        strSelectedControlName = tagNodeTagInfo.Form.ActiveControl.Name

                    End If

                End If

            End If

            ' Nothing makes RemoveForms start from the tree's own root collection.
            RemoveForms(Nothing)

            If _Session Is Nothing Then

                booOk = False

                _TreeIsBuilding = False

            End If

        End If

        If booOk Then

            ' Read once and used for the Datev, Addison and SELVEVEL branches alike, so it adds or
            ' omits all three debtor nodes together.
            Dim booUseDebtorExport As Boolean = _Session.MandateSettings.MandateSettingsRow.UseDebtorExport

            With Me

                ' Root-Node
                _RootInfoNode = New TreeNode(_Session.MandateSettings.MandateSettingsRow.MandateName & " (" & _Session.MandateSettings.MandateSettingsRow.MandateNo.ToString & ")")
                _RootInfoNode.Tag = New NodeTagInfo("Info", NodeTagInfo.NodeTypes.Header, Nothing, Nothing)
                ' The mandate node and the Status node below are both added at top level, so
                ' Status is a sibling of the mandate node rather than its child.
                .Nodes.Add(_RootInfoNode)


                ' Status Node

                Dim treeNodeInfoStatus As New TreeNode("Status")
                Dim formInfo As New frmInfo(_Session)
                treeNodeInfoStatus.Tag = New NodeTagInfo("Status", NodeTagInfo.NodeTypes.Info, _Session, formInfo)

                .Nodes.Add(treeNodeInfoStatus)

                ' BookkeepingSystemID 0 adds the Datev import nodes and 1 the Addison ones. The
                ' same values decide the settings nodes further down, so any other value shows
                ' neither system.
                If _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 0 Then

                    '#######################################################################################
                    ' DATEV
                    '#######################################################################################

                    '#######################################################################
                    ' DATEV Import
                    Dim treeDatevOPsNode As New TreeNode("Datev Import")
                    treeDatevOPsNode.Tag = New NodeTagInfo("Datev Import", NodeTagInfo.NodeTypes.Header, _Session, Nothing)
                    treeDatevOPsNode.Text = "Datev Import"
                    treeDatevOPsNode.EnsureVisible()
                    .Nodes.Add(treeDatevOPsNode)

                    Dim treeOpenItemsNode As New TreeNode("Datev OPs")
                    treeOpenItemsNode.Tag = New NodeTagInfo("Datev OPs", NodeTagInfo.NodeTypes.DatevOP, _Session, New frmDatevOPs(_Session.Datev.DatevOps, False, 0, ""))
                    ' The displayed Text set here replaces the constructor's text; the tag's
                    ' Description can differ from it, as in "Datev OPs" versus "Datev OP´s" here.
                    treeOpenItemsNode.Text = "Datev OP´s"
                    treeOpenItemsNode.EnsureVisible()
                    treeDatevOPsNode.Nodes.Add(treeOpenItemsNode)

                    Dim treeNotSellableOpenItemsNode As New TreeNode("Nicht verkaufbare Datev OPs")
                    treeNotSellableOpenItemsNode.Text = "Nicht verkaufbare Datev OP´s"
                    treeNotSellableOpenItemsNode.Tag = New NodeTagInfo("Nicht verkaufbare Datev OP´s", NodeTagInfo.NodeTypes.DatevNotSellableOP, _Session, New frmDatevOPNotSellable(_Session.Datev.DatevOpsNotSellable))
                    treeNotSellableOpenItemsNode.EnsureVisible()
                    treeDatevOPsNode.Nodes.Add(treeNotSellableOpenItemsNode)

                    '#######################################################################
                    ' DATEV Debitorenexport
                    If booUseDebtorExport Then

                        Dim treeDebtorsNode As New TreeNode("Datev Debitoren")
                        treeDebtorsNode.Text = "Datev Debitoren"
                        treeDebtorsNode.Tag = New NodeTagInfo("Datev Debitoren", NodeTagInfo.NodeTypes.DatevDebtor, _Session, New frmDatevDebtors(_Session.Datev.DatevDebtors))

                        treeDebtorsNode.EnsureVisible()
                        treeDatevOPsNode.Nodes.Add(treeDebtorsNode)

                        Dim treeNotSellableDebtorsNode As New TreeNode("Nicht übermittelbare Datev Debitoren")
                        treeNotSellableDebtorsNode.Text = "Nicht übermittelbare Datev Debitoren"
                        treeNotSellableDebtorsNode.Tag = New NodeTagInfo("Nicht übermittelbare Datev Debitoren", NodeTagInfo.NodeTypes.DatevNotSellableDebtor, _Session, New frmDatevDebtorsNotSellable(_Session.Datev.DatevDebtorsNotSellable))
                        treeNotSellableDebtorsNode.EnsureVisible()
                        treeDatevOPsNode.Nodes.Add(treeNotSellableDebtorsNode)

                    End If

                End If


                If _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 1 Then

                    '#######################################################################################
                    ' ADDISON
                    '#######################################################################################
                    ' ADDISON IMPORT
                    Dim treeAddisonOpsNode As New TreeNode("Addison Import")
                    treeAddisonOpsNode.Tag = New NodeTagInfo("Addison Import", NodeTagInfo.NodeTypes.Header, _Session, Nothing)
                    treeAddisonOpsNode.Text = "Addison Import"
                    treeAddisonOpsNode.EnsureVisible()
                    .Nodes.Add(treeAddisonOpsNode)

                    Dim treeOpenItemsNode As New TreeNode("Addison OPs")
                    treeOpenItemsNode.Tag = New NodeTagInfo("Addison OPs", NodeTagInfo.NodeTypes.AddisonOP, _Session, New frmAddisonOPs(_Session.Addison.AddisonOPs, False, 0, ""))
                    treeOpenItemsNode.Text = "Addison OP´s"
                    treeOpenItemsNode.EnsureVisible()
                    treeAddisonOpsNode.Nodes.Add(treeOpenItemsNode)

                    Dim treeNotSellableOpenItemsNode As New TreeNode("Nicht verkaufbare Addison OPs")
                    treeNotSellableOpenItemsNode.Text = "Nicht verkaufbare Addison OP´s"
                    treeNotSellableOpenItemsNode.Tag = New NodeTagInfo("Nicht verkaufbare Addison OP´s", NodeTagInfo.NodeTypes.AddisonNotSellableOP, _Session, New frmAddisonOPsNotSellable(_Session.Addison.AddisonOPsNotSellable))
                    treeNotSellableOpenItemsNode.EnsureVisible()
                    treeAddisonOpsNode.Nodes.Add(treeNotSellableOpenItemsNode)

                    '#######################################################################
                    ' ADDISON Debitorenexport
                    If booUseDebtorExport Then

                        Dim treeDebtorsNode As New TreeNode("Addison Debitoren")
                        treeDebtorsNode.Text = "Addison Debitoren"
                        treeDebtorsNode.Tag = New NodeTagInfo("Addison Debitoren", NodeTagInfo.NodeTypes.AddisonDebtor, _Session, New frmAddisonDebtors(_Session.Addison.AddisonDebtors))

                        treeDebtorsNode.EnsureVisible()
                        treeAddisonOpsNode.Nodes.Add(treeDebtorsNode)

                        Dim treeNotSellableDebtorsNode As New TreeNode("Nicht übermittelbare Addison Debitoren")
                        treeNotSellableDebtorsNode.Text = "Nicht übermittelbare Addison Debitoren"
                        treeNotSellableDebtorsNode.Tag = New NodeTagInfo("Nicht übermittelbare Addison Debitoren", NodeTagInfo.NodeTypes.AddisonNotSellableDebtor, _Session, New frmAddisonDebtorsNotSellable(_Session.Addison.AddisonDebtorsNotSellable))
                        treeNotSellableDebtorsNode.EnsureVisible()
                        treeAddisonOpsNode.Nodes.Add(treeNotSellableDebtorsNode)

                    End If

                End If


                '#######################################################################################
                ' SELVEVEL Export
                '#######################################################################################

                Dim treeDFBOPsNode As New TreeNode("SELVEVEL-Export")
                treeDFBOPsNode.Text = "SELVEVEL Export"
                treeDFBOPsNode.Tag = New NodeTagInfo("SELVEVEL-Export", NodeTagInfo.NodeTypes.Header, _Session, Nothing)
                .Nodes.Add(treeDFBOPsNode)

                ' SELVEVEL OPS
                Dim treeOPsNode As New TreeNode("SELVEVEL-OPS")
                treeOPsNode.Text = "SELVEVEL OP´s"
                treeOPsNode.Tag = New NodeTagInfo("SELVEVEL-OP's", NodeTagInfo.NodeTypes.DFBOP, _Session, New frmSELVEVELOps(_Session.SELVEVEL.DFBOPs))
                treeDFBOPsNode.Nodes.Add(treeOPsNode)


                '#######################################################################
                ' SELVEVEL Debitorenexport
                If booUseDebtorExport Then

                    Dim treeDebtorsNode As New TreeNode("SELVEVEL-Debitoren")
                    treeDebtorsNode.Text = "SELVEVEL-Debitoren"
                    treeDebtorsNode.Tag = New NodeTagInfo("SELVEVEL-Debitoren", NodeTagInfo.NodeTypes.SELVEVELDebtor, _Session, New frmSELVEVELDebtors(_Session.SELVEVEL.SELVEVELDebtors))
                    treeDFBOPsNode.Nodes.Add(treeDebtorsNode)

                End If


                ' Only SELVEVELFactoringTypeID 1 adds the balance data and sent items nodes under
                ' the export header; any other value omits both.
                If _Session.MandateSettings.MandateSettingsRow.SELVEVELFactoringTypeID = 1 Then

                    ' OpExportbalance Nodes
                    Dim treeOpExportBalanceNode As New TreeNode("OP-Ausgleichsdaten")
                    treeOpExportBalanceNode.Text = "OP-Ausgleichsdaten"
                    treeOpExportBalanceNode.Tag = New NodeTagInfo("OP-Ausgleichsdaten", NodeTagInfo.NodeTypes.DFBOPExportBalance, _Session, New frmDFBOPExportBalanceHeaders(_Session.SELVEVEL.DFBOPExportBalanceHeaders))
                    treeOpExportBalanceNode.EnsureVisible()
                    treeDFBOPsNode.Nodes.Add(treeOpExportBalanceNode)

                    Dim treeDFBOPsSendedNode As New TreeNode("An SELVEVEL übermittelte OPS")
                    treeDFBOPsSendedNode.Text = "An SELVEVEL übermittelte Ops"
                    treeDFBOPsSendedNode.Tag = New NodeTagInfo("An SELVEVEL übermittelte OP´s", NodeTagInfo.NodeTypes.DFBOPsSended, _Session, New frmDFBOPsSended(_Session.SELVEVEL.DFBOPsSended))
                    treeDFBOPsSendedNode.EnsureVisible()
                    treeDFBOPsNode.Nodes.Add(treeDFBOPsSendedNode)

                End If


                ' Einstellungen Node
                Dim treeSettingsNode As New TreeNode("Einstellungen")
                treeSettingsNode.Text = "Einstellungen"
                treeSettingsNode.Tag = New NodeTagInfo("Einstellungen", NodeTagInfo.NodeTypes.Header, _Session, Nothing)
                treeSettingsNode.EnsureVisible()
                .Nodes.Add(treeSettingsNode)

                ' Mandantendaten Node 
                Dim treeMandateSettingsNode As New TreeNode("Allgemein")
                treeMandateSettingsNode.Text = "Allgemein"
                ' For this node the LogicObject is the mandate settings object rather than the
                ' session, unlike most other nodes.
                treeMandateSettingsNode.Tag = New NodeTagInfo("Allgemein", NodeTagInfo.NodeTypes.MandateSettings, _Session.MandateSettings, New frmMandateSettings(_Session.MandateSettings))
                treeMandateSettingsNode.EnsureVisible()
                treeSettingsNode.Nodes.Add(treeMandateSettingsNode)

                If _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 0 Then

                    ' DATEV-Einstellungen Node
                    Dim treeDatevSettingsNode As New TreeNode("Datev")
                    treeDatevSettingsNode.Text = "Datev"
                    treeDatevSettingsNode.Tag = New NodeTagInfo("Datev-Einstellungen", NodeTagInfo.NodeTypes.DatevSettings, _Session, New frmDatevSettings(_Session.Datev.DatevSettings))
                    treeSettingsNode.Nodes.Add(treeDatevSettingsNode)

                End If

                If _Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = 1 Then

                    ' ADDISON-Einstellungen Node
                    Dim treeAddisonSettingsNode As New TreeNode("Addison")
                    treeAddisonSettingsNode.Text = "Addison"
                    ' The LogicObject is again the mandate settings object, while the form
                    ' receives the Addison settings.
                    treeAddisonSettingsNode.Tag = New NodeTagInfo("Addison", NodeTagInfo.NodeTypes.AddisonSettings, _Session.MandateSettings, New frmAddisonSettings(_Session.Addison.AddisonSettings))
                    treeSettingsNode.Nodes.Add(treeAddisonSettingsNode)

                End If

                Dim treeSELVEVELObligosNode As New TreeNode("SELVEVEL Obligos")
                treeSELVEVELObligosNode.Text = "SELVEVEL-Obligos"
                treeSELVEVELObligosNode.Tag = New NodeTagInfo("DBF Obligos", NodeTagInfo.NodeTypes.SELVEVELObligos, _Session, New frmSELVEVELObligos(_Session.SELVEVEL.SELVEVELObligos))
                ' Added for every mandate, whatever its bookkeeping system or factoring type, as
                ' are the account nodes that follow.
                treeSettingsNode.Nodes.Add(treeSELVEVELObligosNode)

                ' eingeschlossene Konten Node 
                Dim treeIncludedAccountsNode As New TreeNode("eingeschlossene Konten")
                treeIncludedAccountsNode.Text = "eingeschlossene Konten"
                treeIncludedAccountsNode.Tag = New NodeTagInfo("eingeschlossene Konten", NodeTagInfo.NodeTypes.IncludedAccounts, _Session, New frmIncludedAccounts(_Session.IncludedAccounts))
                treeSettingsNode.Nodes.Add(treeIncludedAccountsNode)

                ' ausgeschlossene Konten Node 
                Dim treeknockAccountsNode As New TreeNode("ausgeschlossene Konten")
                treeknockAccountsNode.Text = "ausgeschlossene Konten"
                treeknockAccountsNode.Tag = New NodeTagInfo("ausgeschlossene Konten", NodeTagInfo.NodeTypes.KnockAccounts, _Session, New frmKnockAccounts(_Session.KnockAccounts))
                treeSettingsNode.Nodes.Add(treeknockAccountsNode)

                ' Bankkonten Node 
                Dim treeBankAccountsNode As New TreeNode("Bankkonten")
                treeBankAccountsNode.Text = "Bankkonten"
                treeBankAccountsNode.Tag = New NodeTagInfo("Bankkonten", NodeTagInfo.NodeTypes.BankAccounts, _Session, New frmBankAccounts(_Session.BankAccounts))
                treeSettingsNode.Nodes.Add(treeBankAccountsNode)


                ' Kassenkonten Node 
                Dim treeCashAccountsNode As New TreeNode("Kassenkonten")
                treeCashAccountsNode.Text = "Kassenkonten"
                treeCashAccountsNode.Tag = New NodeTagInfo("Kassenkonten", NodeTagInfo.NodeTypes.CashAccounts, _Session, New frmCashAccounts(_Session.CashAccounts))
                treeSettingsNode.Nodes.Add(treeCashAccountsNode)


                ' Erlöskonten Node 
                Dim treeRevenueAccountsNode As New TreeNode("Erlöskonten")
                treeRevenueAccountsNode.Text = "Erlöskonten"
                treeRevenueAccountsNode.Tag = New NodeTagInfo("Erlöskonten", NodeTagInfo.NodeTypes.RevenueAccounts, _Session, New frmRevenueAccounts(_Session.RevenueAccounts))
                treeSettingsNode.Nodes.Add(treeRevenueAccountsNode)


                ' Treeview expandieren
                .ExpandAll()

                ' zuvor selektierten Control selektieren, damit alles wieder zurückgesetzt wird.
                If strSelectedNodeFormName <> "" Then

                    ' The old forms are disposed, so matching works by form name alone; the first
                    ' node in depth-first order whose new form has that name is selected.
                    Dim formNode As TreeNode = Me.GetNode(strSelectedNodeFormName)

                    If formNode IsNot Nothing Then

                        Me.SelectedNode = formNode

                        Dim treeTagInfo As NodeTagInfo = CType(Me.SelectedNode.Tag, NodeTagInfo)

                        If strSelectedControlName <> "" Then

                            ' Controls(name) searches only the form's direct children and returns
                            ' Nothing when none has that name. An active control that sat inside a
                            ' container is therefore not refocused.
                            Dim ctrSelected As Control = treeTagInfo.Form.Controls(strSelectedControlName)

                            If ctrSelected IsNot Nothing Then

                                ctrSelected.Focus()

                                ctrSelected.Select()

                            End If

                        End If

                    End If
                End If

                ' Cleared only on this path and on the Nothing-session path above, so Build can
                ' run again afterwards.
                _TreeIsBuilding = False

            End With

        End If

    End Sub

    ''' <summary>
    ''' Closes and disposes every form depth-first, then empties each collection, so child nodes are
    ''' cleared before their parents' collection. A node whose Tag is Nothing is skipped together
    ''' with its subtree, though the Clear on its level still removes it.
    ''' </summary>
    Private Sub RemoveForms(ByVal Nodes As TreeNodeCollection)

        ' Nur um zu Löschwecken alle Forms entfernen, um im NodeBeforeSelect-Event entprechende Testing auf die Form
        ' auszuführen.

        If Nodes Is Nothing Then

            Nodes = Me.Nodes

        End If

        If Nodes IsNot Nothing Then

            For Each tn As TreeNode In Nodes

                If tn IsNot Nothing AndAlso tn.Tag IsNot Nothing Then

                    Dim tagInfo As NodeTagInfo = CType(tn.Tag, NodeTagInfo)

                    If tagInfo.Form IsNot Nothing Then

                        tagInfo.Form.Close()
                        tagInfo.Form.Dispose()
                        tagInfo.Form = Nothing

                    End If

                    If tn.Nodes IsNot Nothing Then

                        RemoveForms(tn.Nodes)

                    End If

                End If

            Next

            ' Cleared after the loop, since changing a collection while For Each enumerates it
            ' throws.
            Nodes.Clear()

        End If

    End Sub

    ''' <summary>
    ''' Unlike RemoveForms, this keeps every node in place and leaves each tag's Form set to
    ''' Nothing. GetNode cannot find those nodes again until the next Build creates new forms.
    ''' </summary>
    Friend Sub Unload()

        Unload(Nodes)

    End Sub

    Private Sub Unload(ByVal StartNodes As TreeNodeCollection)

        If StartNodes IsNot Nothing Then

            If StartNodes.Count > 0 Then

                For Each currNode As TreeNode In StartNodes

                    ' Here every node must carry a NodeTagInfo: a Nothing Tag is not skipped, and
                    ' reading Form then throws NullReferenceException.
                    Dim nodeInfo As NodeTagInfo = CType(currNode.Tag, NodeTagInfo)

                    If nodeInfo.Form IsNot Nothing Then

                        nodeInfo.Form.Close()
                        nodeInfo.Form.Dispose()
                        nodeInfo.Form = Nothing

                    End If

                    If currNode.Nodes IsNot Nothing AndAlso currNode.Nodes.Count > 0 Then

                        Unload(currNode.Nodes)

                    End If

                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty tree or when no form has this name. Names are compared with the
    ''' VB = operator, and header nodes never match because they have no form.
    ''' </summary>
    Friend Function GetNode(ByVal FormName As String) As TreeNode

        Dim nodeReturn As TreeNode = Nothing

        If Nodes IsNot Nothing AndAlso Nodes.Count > 0 Then

            nodeReturn = InnerGetNode(Nodes, FormName)

        End If

        Return nodeReturn

    End Function

    Private Function InnerGetNode(ByVal Nodes As TreeNodeCollection, ByVal FormName As String) As TreeNode

        Dim nodeReturn As TreeNode = Nothing

        For Each tn As TreeNode In Nodes

            ' A node is tested before its children, and the first match stops the search at every
            ' level on the way back up.
            If TypeOf tn.Tag Is NodeTagInfo Then

                Dim treeTagInfo As NodeTagInfo = CType(tn.Tag, NodeTagInfo)

                If treeTagInfo.Form IsNot Nothing Then

                    If treeTagInfo.Form.Name = FormName Then

                        nodeReturn = tn
                        Exit For

                    End If

                End If

            End If

            If tn.Nodes IsNot Nothing Then

                ' Each child call's result overwrites nodeReturn, but the loop exits as soon as
                ' one is not Nothing, so a found node is never lost.
                nodeReturn = InnerGetNode(tn.Nodes, FormName)

                If nodeReturn IsNot Nothing Then

                    Exit For

                End If

            End If

        Next

        Return nodeReturn

    End Function

    Private Sub _GarreviaSession_MandateSettingsChanged(ByVal NewMandateNo As Integer, ByVal NewMandateName As String) Handles _Session.MandateSettingsChanged

        ' Fires only while a session is attached by Build, which has created the root node by
        ' then. For name "Test" and number 12 the text becomes "Test (12) ", with a trailing space
        ' that Build does not add.
        _RootInfoNode.Text = NewMandateName & " (" & NewMandateNo.ToString & ") "

    End Sub

End Class
