Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Xml
Imports System.ComponentModel

''' <summary>
''' Main window of a password store. Rows of title, username, password and URL live in the dataset
''' dsSafePass, are shown through a sorted and filtered DataView in dgPassword, and are saved to and
''' loaded from one encrypted file. strPassword and strFilename together identify the open document.
''' HasChanged reads row states to decide when to ask about saving, and Encrypt and Decrypt call
''' AcceptChanges so that a successful save or load resets that state.
''' </summary>
Public Class FormMain
    ''' <summary>
    ''' Password of the open file, kept so Save and Refresh can encrypt and decrypt without asking.
    ''' An empty string means no password is known yet, which sends Save to Save As and lets
    ''' RestoreWindow skip its prompt.
    ''' </summary>
    Private strPassword As String = ""
    Private _strFileName As String = ""
    ''' <summary>
    ''' Last write time of the open file as recorded at open, save or refresh, or Date.MinValue when
    ''' the file did not exist. Save and the watcher compare it with the file's current time to
    ''' notice writes made elsewhere.
    ''' </summary>
    Private dtLastWriteTime As DateTime
    ''' <summary>
    ''' Sort order of the grid's DataView. It names the same four columns that form the password
    ''' table's primary key.
    ''' </summary>
    Private strSort As String = "[Title], [Username], [Password], [URL]"
    Private WithEvents niTray As NotifyIcon
    Private rflFiles As RecentFileList
    Public WithEvents hKeyRestore As HotKey
    Private cVersion As CheckVersion
    ''' <summary>
    ''' Host whose credentials were last stored with cmdkey for a remote desktop link, so they can
    ''' be removed when another host is opened or the form closes. Empty when none were stored.
    ''' </summary>
    Private strLastRDPTarget As String = ""
    Private WithEvents fsw As System.IO.FileSystemWatcher
    ''' <summary>
    ''' Drives the blinking of the Refresh button while the file on disk differs from the one
    ''' loaded.
    ''' </summary>
    Private WithEvents t As System.Windows.Forms.Timer
    Private appImages As Images
    Private cbm As Reflector.UserInterface.CommandBarManager
    Private cbmFile As Reflector.UserInterface.CommandBarMenu
    Private cbmTools As Reflector.UserInterface.CommandBarMenu
    Private cbmHelp As Reflector.UserInterface.CommandBarMenu
    Private cbmRecentFiles As Reflector.UserInterface.CommandBarMenu
    Private cbcmMain As New Reflector.UserInterface.CommandBarContextMenu
    Private cbbEdit As Reflector.UserInterface.CommandBarButton
    Private cbbCopyUsername As Reflector.UserInterface.CommandBarButton
    Private cbbCopyPassword As Reflector.UserInterface.CommandBarButton
    Private cbbCopyURL As Reflector.UserInterface.CommandBarButton
    Private cbbDelete As Reflector.UserInterface.CommandBarButton
    Private cbbOpenURL As Reflector.UserInterface.CommandBarButton
    Private cbbRefresh As Reflector.UserInterface.CommandBarButton
    Private cbMenu As Reflector.UserInterface.CommandBar
    Private cbToolbar As Reflector.UserInterface.CommandBar

    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        Application.EnableVisualStyles()
        InitializeComponent()
        fsw = New FileSystemWatcher
        appImages = New Images
        t = New System.Windows.Forms.Timer
        ' Each tick swaps the Refresh icon, so the button blinks every 400 ms while the timer is
        ' enabled.
        t.Interval = 400
    End Sub

    <STAThread()> Public Shared Sub Main()
        Application.Run(My.Forms.FormMain)
    End Sub

    ''' <summary>
    ''' Setting the file name also records the file's current write time and points the watcher at
    ''' it. Setting an empty string turns the watcher off and resets the time to Date.MinValue,
    ''' because File.Exists is False for it.
    ''' </summary>
    Private Property strFilename() As String
        Get
            Return _strFileName
        End Get
        Set(ByVal value As String)
            _strFileName = value
            UpdateLastWriteTime(value)
            SetFileSystemWatcher(value)
        End Set
    End Property

#Region "Form Load"
    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Mono raises Load again each time it recreates the window, as ShowInTaskbar changes do.
        If rflFiles IsNot Nothing Then Exit Sub
        ' Creating the list here is what the guard above tests, so the tables, menus and handlers
        ' below are added only once. A second pass would fail, since a dataset rejects a second
        ' table of the same name.
        rflFiles = New RecentFileList(10)
        BuildMenu()

        dsSafePass.Tables.Add(New DataTable("password"))
        dsSafePass.Tables("password").Columns.Add(New DataColumn("Title", System.Type.GetType("System.String")))
        dsSafePass.Tables("password").Columns.Add(New DataColumn("Username", System.Type.GetType("System.String")))
        dsSafePass.Tables("password").Columns.Add(New DataColumn("Password", System.Type.GetType("System.String")))
        dsSafePass.Tables("password").Columns.Add(New DataColumn("URL", System.Type.GetType("System.String")))
        ' PasswordX is an expression column whose expression is a constant, so every row shows the
        ' same mask. The grid binds its Password column to it while passwords are hidden, and the
        ' real value stays in Password for copying and saving.
        dsSafePass.Tables("password").Columns.Add(New DataColumn("PasswordX", System.Type.GetType("System.String"), "'• • • • • • • •'"))
        ' The primary key spans all four text columns, so a row is a duplicate only when title,
        ' username, password and URL all match another row. With EnforceConstraints on, adding or
        ' editing into such a duplicate throws, which btAdd, EditRow and Import catch.
        dsSafePass.Tables("password").PrimaryKey = New DataColumn() {dsSafePass.Tables("password").Columns(0), dsSafePass.Tables("password").Columns(1), dsSafePass.Tables("password").Columns(2), dsSafePass.Tables("password").Columns(3)}

        ' properties holds name and value pairs saved with the file; SetDataVersion keeps a single
        ' Version row in it.
        dsSafePass.Tables.Add(New DataTable("properties"))
        dsSafePass.Tables("properties").Columns.Add(New DataColumn("Name", System.Type.GetType("System.String")))
        dsSafePass.Tables("properties").Columns.Add(New DataColumn("Value", System.Type.GetType("System.String")))

        ' The grid binds to a view, not the table, so sorting by strSort and the search RowFilter
        ' apply. Other methods cast DataSource back to DataView and index it by view position, not
        ' table position.
        Dim dv As New DataView(dsSafePass.Tables("password"))
        dv.Sort = strSort
        dgPassword.DataSource = dv

        Me.Text = Application.ProductName & " " & Application.ProductVersion.Substring(0, Application.ProductVersion.LastIndexOf("."))
        hpMain.SetHelpString(dgPassword, "Fill this grid with all your passwords. Double-click usernames and passwords to place them in clipboard.")

        Me.Icon = New System.Drawing.Icon(Me.GetType(), "SafePass.ico")

        niTray = New NotifyIcon
        With niTray
            .Visible = False
            .Icon = Me.Icon
            .Text = Application.ProductName
            .ContextMenu = cmTray
        End With

        ' The restore hotkey is read from the registry only when enabled. Otherwise a HotKey with
        ' modifier and key 0 is created, so hKeyRestore is never Nothing when OnClosing calls
        ' Unregister.
        If CBool(RegistryData.GetValue("Enable Global Hotkey", False)) Then
            hKeyRestore = New HotKey(CInt(RegistryData.GetValue("HotKey1 Modifier", 0)), CInt(RegistryData.GetValue("HotKey1 KeyCode", 0)))
        Else
            hKeyRestore = New HotKey(0, 0)
        End If

        ' The callback is CheckVersionResponseHandler. The check itself starts only from Shown,
        ' and only when Check Version is set.
        cVersion = New CheckVersion(Me, AddressOf CheckVersionResponseHandler)

        ' This calls the overridden Refresh, which builds the grid's table style, sets button
        ' states and applies the search filter. It must run after the tables and the view exist.
        Refresh()

        ' Each search checkbox keeps its registry key in its Tag. Restoring them raises
        ' CheckedChanged, which reruns Filter, and OnClosing writes them back under the same keys.
        cbTitle.Checked = CBool(RegistryData.GetValue(CStr(cbTitle.Tag), True))
        cbUsername.Checked = CBool(RegistryData.GetValue(CStr(cbUsername.Tag), False))
        cbPassword.Checked = CBool(RegistryData.GetValue(CStr(cbPassword.Tag), False))
        cbUrl.Checked = CBool(RegistryData.GetValue(CStr(cbUrl.Tag), False))

        AddHandler dgPassword.DoubleClick, AddressOf dgPassword_DoubleClick
        ' Row count changes in the view, whether from edits, loads or filters, update the status
        ' bar.
        AddHandler CType(dgPassword.DataSource, DataView).ListChanged, AddressOf dgPassword_ListChanged
        ' Item 1 of the menu bar is the Tools menu, as File, Tools and Help are added in that
        ' order. Its drop-down handler enables Change password only when a file name is set.
        AddHandler CType(cbMenu.Items(1), Reflector.UserInterface.CommandBarMenu).DropDown, AddressOf cbmTools_DropDown
    End Sub

    ''' <summary>
    ''' Builds the menu bar, toolbar and grid context menu with the Reflector command bar classes.
    ''' Buttons kept in fields are the ones that UpdateButtonStatus and the refresh blinking change
    ''' later; the rest are locals.
    ''' </summary>
    Private Sub BuildMenu()
        cbm = New Reflector.UserInterface.CommandBarManager
        cbMenu = New Reflector.UserInterface.CommandBar(Reflector.UserInterface.CommandBarStyle.Menu)
        cbToolbar = New Reflector.UserInterface.CommandBar(Reflector.UserInterface.CommandBarStyle.ToolBar)

        Dim cbsSeparator As New Reflector.UserInterface.CommandBarSeparator
        Dim cbbNew As New Reflector.UserInterface.CommandBarButton(appImages.Icon("New"), "&New...", AddressOf cbbNew_Click, Keys.N Or Keys.Control)
        Dim cbbOpen As New Reflector.UserInterface.CommandBarButton(appImages.Icon("Open"), "&Open...", AddressOf cbbOpen_Click, Keys.O Or Keys.Control)
        Dim cbbSave As New Reflector.UserInterface.CommandBarButton(appImages.Icon("Save"), "&Save", AddressOf cbbSave_Click, Keys.S Or Keys.Control)
        Dim cbbSaveAs As New Reflector.UserInterface.CommandBarButton(Nothing, "Save &As...", AddressOf cbbSaveAs_Click, Keys.None)
        Dim cbbImportFile As New Reflector.UserInterface.CommandBarButton(Nothing, "&Import from file...", AddressOf cbbImportFile_Click, Keys.I Or Keys.Control)
        Dim cbbImportClipboard As New Reflector.UserInterface.CommandBarButton(Nothing, "Import from &clipboard", AddressOf cbbImportClipboard_Click, Keys.J Or Keys.Control)
        Dim cbbExport As New Reflector.UserInterface.CommandBarButton(Nothing, "&Export...", AddressOf cbbExport_Click, Keys.E Or Keys.Control)
        Dim cbbExit As New Reflector.UserInterface.CommandBarButton(Nothing, "E&xit", AddressOf cbbExit_Click, Keys.Q Or Keys.Control)
        Dim cbbOptions As New Reflector.UserInterface.CommandBarButton(appImages.Icon("Tools"), "&Options...", AddressOf cbbOptions_Click, Keys.P Or Keys.Control)
        ' A second Options button with a shorter label is made for the toolbar; both run
        ' cbbOptions_Click.
        Dim cbbOptionsToolbar As New Reflector.UserInterface.CommandBarButton(appImages.Icon("Tools"), "&Options", AddressOf cbbOptions_Click, Keys.P Or Keys.Control)
        Dim cbbChangePassword As New Reflector.UserInterface.CommandBarButton(Nothing, "&Change password...", AddressOf cbbChangePassword_Click, Keys.None)
        Dim cbbAbout As New Reflector.UserInterface.CommandBarButton(Nothing, "&About...", AddressOf cbbAbout_Click, Keys.None)

        cbbRefresh = New Reflector.UserInterface.CommandBarButton(appImages.Icon("Refresh"), "Refresh", AddressOf cbbRefresh_Click, Keys.F5)
        cbbEdit = New Reflector.UserInterface.CommandBarButton(appImages.Icon("Edit"), "Edit", AddressOf btEdit_Click, Keys.F2)
        cbbCopyUsername = New Reflector.UserInterface.CommandBarButton(appImages.Icon("Copy"), "Copy username", AddressOf cbbCopyUsername_Click, Keys.F3)
        cbbCopyPassword = New Reflector.UserInterface.CommandBarButton(appImages.Icon("Copy"), "Copy password", AddressOf cbbCopyPassword_Click, Keys.F4)
        cbbCopyURL = New Reflector.UserInterface.CommandBarButton(appImages.Icon("Copy"), "Copy URL", AddressOf cbbCopyURL_Click, Keys.F5)
        cbbDelete = New Reflector.UserInterface.CommandBarButton(appImages.Icon("Delete"), "Delete", AddressOf btDelete_Click, Keys.Delete)
        cbbOpenURL = New Reflector.UserInterface.CommandBarButton(appImages.Icon("Home"), "Open URL", AddressOf cbbOpenUrl_Click, Keys.F9)

        ' File menu
        cbmFile = cbMenu.Items.AddMenu("&File")
        cbmFile.Items.Add(cbbNew)
        cbmFile.Items.Add(cbbOpen)
        cbmFile.Items.Add(cbsSeparator)
        cbmFile.Items.Add(cbbSave)
        cbmFile.Items.Add(cbbSaveAs)
        cbmFile.Items.Add(cbsSeparator)
        Dim cbmImport As Reflector.UserInterface.CommandBarMenu = cbmFile.Items.AddMenu("&Import")
        cbmImport.Items.Add(cbbImportFile)
        cbmImport.Items.Add(cbbImportClipboard)
        cbmFile.Items.Add(cbbExport)
        cbmFile.Items.Add(cbsSeparator)
        cbmRecentFiles = cbmFile.Items.AddMenu("&Recent Files")
        ' Fills the recent-files submenu at once from rflFiles, so it is populated before the form
        ' is shown.
        cbmRecentFiles_Refresh()
        cbmFile.Items.Add(cbsSeparator)
        cbmFile.Items.Add(cbbExit)

        ' Tools menu
        cbmTools = cbMenu.Items.AddMenu("&Tools")
        cbmTools.Items.Add(cbbChangePassword)
        cbmTools.Items.Add(cbbOptions)

        ' Help menu
        cbmHelp = cbMenu.Items.AddMenu("&Help")
        cbmHelp.Items.Add(cbbAbout)

        ' Toolbar
        cbToolbar.Items.Add(cbbNew)
        cbToolbar.Items.Add(cbbOpen)
        cbToolbar.Items.Add(cbbSave)
        cbToolbar.Items.Add(cbsSeparator)
        cbToolbar.Items.Add(cbbOptionsToolbar)
        cbToolbar.Items.Add(cbsSeparator)
        cbToolbar.Items.Add(cbbRefresh)
        cbToolbar.Items.Add(cbsSeparator)

        cbm.CommandBars.Add(cbMenu)
        cbm.CommandBars.Add(cbToolbar)
        Me.Controls.Add(cbm)

        ' Context menu
        cbcmMain.Items.Add(cbbEdit)
        cbcmMain.Items.Add(cbbCopyUsername)
        cbcmMain.Items.Add(cbbCopyPassword)
        cbcmMain.Items.Add(cbbCopyURL)
        cbcmMain.Items.Add(cbbOpenURL)
        cbcmMain.Items.Add(cbbDelete)
        ' The context menu starts fully disabled; UpdateButtonStatus enables items once rows are
        ' selected.
        For Each cbi As Reflector.UserInterface.CommandBarItem In cbcmMain.Items
            cbi.IsEnabled = False
        Next
        dgPassword.ContextMenu = cbcmMain
    End Sub

    ''' <summary>
    ''' The command bar manager sees each key message first, so the shortcuts given to its buttons,
    ''' such as Ctrl+S or F2, work anywhere in the form. Only keys it does not handle reach the base
    ''' processing.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If cbm.PreProcessMessage(msg) Then
            Return True
        Else
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If
    End Function

    ''' <summary>
    ''' Runs once the window is visible, so the password dialog that OpenFile shows appears over it.
    ''' </summary>
    Private Sub FormMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim args As String() = Environment.GetCommandLineArgs()
        ' Element 0 of GetCommandLineArgs is the program itself, so an upper bound above 0 means a
        ' file was passed. Only the first argument is opened, and it takes precedence over
        ' reopening the last file.
        If args.GetUpperBound(0) > 0 Then
            OpenFile(args(1))
        ElseIf CBool(RegistryData.GetValue("Open Last")) Then
            Dim strLastFile As String = CStr(RegistryData.GetValue("Last File"))
            If File.Exists(strLastFile) Then
                OpenFile(strLastFile)
            End If
        End If

        If CBool(RegistryData.GetValue("Check Version")) Then
            cVersion.Start()
        End If
    End Sub

    ''' <summary>
    ''' Minimizing with Minimize to System Tray set moves the window to the tray icon. Any other
    ''' size change, including a restore, puts it back in the taskbar and hides the icon. niTray is
    ''' Nothing until Load creates it, so earlier size events are ignored.
    ''' </summary>
    Private Sub FormMain_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If niTray IsNot Nothing Then
            If CBool(RegistryData.GetValue("Minimize to System Tray")) And Me.WindowState = FormWindowState.Minimized Then
                Me.ShowInTaskbar = False
                ' Mono shows the icon again in its hidden window, at the size its old tray slot shrank it to,
                ' and then shrinks it to 2x2 in the new slot: the icon gets a new window each time it is shown.
                If Not niTray.Visible Then
                    ' The icon's private window field is read by reflection. On a runtime without
                    ' that field, or where it is not a Form, fIcon stays Nothing and no handle is
                    ' recreated.
                    Dim fIcon As Form = TryCast(GetType(NotifyIcon).GetField("window", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(niTray), Form)
                    If fIcon IsNot Nothing Then GetType(Control).GetMethod("RecreateHandle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fIcon, Nothing)
                End If
                niTray.Visible = True
            Else
                Me.ShowInTaskbar = True
                niTray.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the recent-files submenu from scratch. Inserting each entry at position 0 shows the
    ''' list from GetList in reverse order. With Show Recent File List off, the submenu stays empty.
    ''' </summary>
    Public Sub cbmRecentFiles_Refresh()
        cbmRecentFiles.Items.Clear()
        If CBool(RegistryData.GetValue("Show Recent File List", True)) Then
            For Each strFile As String In rflFiles.GetList()
                cbmRecentFiles.Items.Insert(0, New Reflector.UserInterface.CommandBarButton(Nothing, strFile, AddressOf cbbRecentFileList_Click, Keys.None))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a new table style for the password table on each call, so a changed Hide Password
    ''' setting takes effect. The four display columns map to the table's first four columns, except
    ''' that display column 2 maps to PasswordX while passwords are hidden.
    ''' </summary>
    Private Sub dgPassword_Refresh()
        Dim ts As New DataGridTableStyle
        dgPassword.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        ts.MappingName = "password"

        Dim cs As DataGridCustom.DataGridTextBoxColumnCustom
        Dim blnHidePassword As Boolean = CBool(RegistryData.GetValue("Hide Password"))
        Dim i As Integer

        For i = 0 To 3
            ' Each column gets the cell colour and font callbacks, which the custom column calls
            ' with a row index, a column index and the grid.
            cs = New DataGridCustom.DataGridTextBoxColumnCustom(i, dgPassword, AddressOf GetCellColor, AddressOf GetCellFont)
            If i = 2 And blnHidePassword Then
                cs.MappingName = dsSafePass.Tables("password").Columns(4).ColumnName
            Else
                cs.MappingName = dsSafePass.Tables("password").Columns(i).ColumnName
            End If
            ts.GridColumnStyles.Add(cs)
        Next

        For i = 0 To 3
            Select Case i
                Case 0
                    ts.GridColumnStyles(i).HeaderText = "Title"
                Case 1
                    ts.GridColumnStyles(i).HeaderText = "Username"
                Case 2
                    ts.GridColumnStyles(i).HeaderText = "Password"
                Case 3
                    ts.GridColumnStyles(i).HeaderText = "URL"
            End Select
        Next

        ' The previous style is removed before the new one, which has the same mapping name, is
        ' added.
        dgPassword.TableStyles.Clear()
        dgPassword.TableStyles.Add(ts)
        dgPassword.Initialize()
    End Sub
#End Region

#Region "Property Overrides"
    ''' <summary>
    ''' True only while the base OnEnabledChanged runs; during that time Refresh only repaints.
    ''' </summary>
    Private blnEnabledChanging As Boolean = False

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        ' Mono repaints a control whose Enabled changes (as a modal dialog opens and closes) by
        ' calling Refresh, which must not reload the grid then.
        blnEnabledChanging = True
        MyBase.OnEnabledChanged(e)
        blnEnabledChanging = False
    End Sub

    ''' <summary>
    ''' This Refresh resets more than the paint. It clears the selection, rebuilds the column
    ''' styles, updates buttons and the row count, and reapplies the search text as a filter.
    ''' Callers use it after loading a file and on the Refresh button.
    ''' </summary>
    Public Overrides Sub Refresh()
        If blnEnabledChanging Then
            MyBase.Refresh()
            Exit Sub
        End If

        dgPassword.UnselectAll()
        dgPassword_Refresh()
        UpdateButtonStatus()
        StatusBarRefresh()

        ' The search handler is called directly, with Nothing as its event args, to run Filter
        ' again after the grid style was replaced.
        tbSearch_TextChanged(Me, Nothing)

        MyBase.Refresh()

    End Sub
#End Region

#Region "Button Methods"

    Private Sub btDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btDelete.Click
        If MessageBox.Show("Are you sure you want to delete the selected rows?", "Delete rows", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
            Dim i As Integer
            ' Deletes the selected rows one at a time by view position. Each deletion moves every
            ' later row of the view up by one, so all stored positions above the one about to go
            ' are lowered first. With positions 2, 5, 3 they become 2, 4, 2 and row 2 is deleted.
            ' The list 4, 2 stays as it is and row 4 (first 5) is deleted. Finally row 2 (first 3)
            ' is deleted.
            While dgPassword.alSelected.Count > 0
                For i = 0 To dgPassword.alSelected.Count - 1
                    If dgPassword.alSelected(i) > dgPassword.alSelected(0) Then
                        dgPassword.alSelected(i) -= 1
                    End If
                Next
                dgPassword.blnEditMode = True
                ' Row.Delete removes an added row or marks an existing one Deleted. Either way the
                ' row leaves the view, which the index shift relies on, and a Deleted row still
                ' makes HasChanged report a change.
                CType(dgPassword.DataSource, DataView)(CInt(dgPassword.alSelected(0))).Row.Delete()
                dgPassword.blnEditMode = False
                dgPassword.alSelected.RemoveAt(0)
            End While
            dgPassword_SelectedRowsChanged()
            dgPassword.Refresh()
            ' Mono leaves the focus on the button just disabled, which then takes no keys.
            dgPassword.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Adds a row from the Add dialog, then finds where it landed in the sorted, filtered view and
    ''' selects and scrolls to it.
    ''' </summary>
    Private Sub btAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAdd.Click
        Dim intTotalCount As Integer
        Dim intRowCount As Integer

        Dim dr As DataRow
        Dim f As New FormAddEdit

        f.Text = "Add"

        If f.ShowDialog(Me) = DialogResult.OK Then
            dr = dsSafePass.Tables("password").NewRow
            dr("Title") = f.tbTitle.Text
            dr("Username") = f.tbUserName.Text
            dr("Password") = f.tbPassword.Text
            dr("URL") = f.tbUrl.Text
            dgPassword.blnEditMode = True

            Try
                ' Rows.Add enforces the four-column primary key and throws for a duplicate, which
                ' is reported; the row is then not in the table.
                dsSafePass.Tables("password").Rows.Add(dr)
                dgPassword.blnEditMode = False
            Catch ex As Exception
                dgPassword.blnEditMode = False
                MessageBox.Show("Row could not be added. Possible duplicate?", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Try

            dgPassword.UnselectAll()

            ' The loop leaves intRowCount equal to intTotalCount when the row is not in the view,
            ' either because the add failed or because the current filter hides it. In that case
            ' nothing is selected.
            intTotalCount = dgPassword.BindingContext.Item(dgPassword.DataSource, dgPassword.DataMember).Count
            For intRowCount = 0 To intTotalCount - 1
                If CType(dgPassword.DataSource, DataView)(intRowCount).Row Is dr Then
                    Exit For
                End If
            Next
            If intRowCount < intTotalCount Then
                dgPassword.SelectRow(New DataGridCell(intRowCount, 0))
                dgPassword.ScrollToRow(intRowCount)
            End If
            dgPassword.Refresh()
        End If

    End Sub


    Private Sub btEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btEdit.Click
        EditRow()
    End Sub

    ''' <summary>
    ''' Edits the first selected row in the Edit dialog. Precondition: alSelected holds at least one
    ''' view position. The Edit buttons are enabled only when exactly one row is selected.
    ''' </summary>
    Private Sub EditRow()
        Dim dr As DataRow
        dr = CType(dgPassword.DataSource, DataView)(CInt(dgPassword.alSelected(0))).Row

        Dim f As New FormAddEdit

        f.Text = "Edit"
        f.tbTitle.Text = CStr(dr("Title"))
        f.tbUserName.Text = CStr(dr("UserName"))
        f.tbPassword.Text = CStr(dr("Password"))
        f.tbUrl.Text = CStr(dr("URL"))

        If f.ShowDialog(Me) = DialogResult.OK Then
            dgPassword.blnEditMode = True

            Try
                ' Each field is written directly on the row, so the primary key is checked at each
                ' assignment; a duplicate throws there and is reported.
                dr("Title") = f.tbTitle.Text
                dr("UserName") = f.tbUserName.Text
                dr("Password") = f.tbPassword.Text
                dr("URL") = f.tbUrl.Text
                dgPassword.blnEditMode = False
            Catch ex As Exception
                dgPassword.blnEditMode = False
                MessageBox.Show("Row could not be edited. Possible duplicate?", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Try
            dgPassword.Refresh()
        End If
    End Sub
#End Region

#Region "Datagrid Methods"

    ''' <summary>
    ''' Rows in the grid's selection list get the highlight text colour. Other rows get WindowText,
    ''' but only for a grid named dgPassword; any other grid gets the default Color.
    ''' </summary>
    Private Function GetCellColor(ByVal iRow As Integer, ByVal iCol As Integer, ByVal dg As DataGrid) As Color
        Dim ci As Color
        If Not CType(dg, DataGridCustom.DataGridCustom).alSelected.Contains(iRow) Then
            Select Case dg.Name
                Case "dgPassword"
                    ci = SystemColors.WindowText
            End Select
        Else
            ci = SystemColors.HighlightText
        End If
        Return ci
    End Function

    Private Function GetCellFont(ByVal iRow As Integer, ByVal iCol As Integer, ByVal dg As DataGrid) As Font
        Return New Font(dg.Font, FontStyle.Regular)
    End Function

    Private Sub dgPassword_SelectedRowsChanged() Handles dgPassword.SelectedRowsChanged
        ' Used to check if the buttons will by enabled or not
        UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Sets both the form's buttons and the context menu items from the selection count: none
    ''' disables everything, one enables all, several allow only delete. Copy URL and Open URL also
    ''' need a non-empty URL in column 3 of the single selected row.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        ' Used to check if the buttons will by enabled or not
        If dgPassword.alSelected.Count = 0 Then
            btEdit.Enabled = False
            btDelete.Enabled = False
        ElseIf dgPassword.alSelected.Count > 1 Then
            btEdit.Enabled = False
            btDelete.Enabled = True
        Else
            btEdit.Enabled = True
            btDelete.Enabled = True
        End If

        If dgPassword.alSelected.Count = 1 Then
            Me.cbbEdit.IsEnabled = True
            Me.cbbDelete.IsEnabled = True
            Me.cbbCopyUsername.IsEnabled = True
            Me.cbbCopyPassword.IsEnabled = True
            If CType(dgPassword.DataSource, DataView)(CInt(dgPassword.alSelected(0))).Row.Item(3).ToString.Length > 0 Then
                Me.cbbCopyURL.IsEnabled = True
                Me.cbbOpenURL.IsEnabled = True
            Else
                Me.cbbCopyURL.IsEnabled = False
                Me.cbbOpenURL.IsEnabled = False
            End If
        ElseIf dgPassword.alSelected.Count = 0 Then
            Me.cbbEdit.IsEnabled = False
            Me.cbbDelete.IsEnabled = False
            Me.cbbCopyUsername.IsEnabled = False
            Me.cbbCopyPassword.IsEnabled = False
            Me.cbbCopyURL.IsEnabled = False
            Me.cbbOpenURL.IsEnabled = False
        Else
            Me.cbbEdit.IsEnabled = False
            Me.cbbDelete.IsEnabled = True
            Me.cbbCopyUsername.IsEnabled = False
            Me.cbbCopyPassword.IsEnabled = False
            Me.cbbCopyURL.IsEnabled = False
            Me.cbbOpenURL.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Acts on the cell last hit in the grid. Double-clicking the title edits the row, the username
    ''' or password copies it to the clipboard, and the URL opens it with the row's credentials. The
    ''' real password at item 2 is copied even when the column shows the PasswordX mask.
    ''' </summary>
    Protected Sub dgPassword_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim bl As Boolean
        Dim hti As System.Windows.Forms.DataGrid.HitTestInfo

        sbp1.Text = ""

        hti = dgPassword.HitTest(dgPassword.iLastHitX, dgPassword.iLastHitY)
        ' HitTest gives row -1 for headers and empty space, which are ignored.
        If hti.Row > -1 Then
            Select Case hti.Column
                Case 0
                    EditRow()
                ' Case Is < 3 is reached only for columns 1 and 2, since column 0 is taken by the
                ' case above.
                Case Is < 3
                    bl = False
                    If hti.Column = 1 Then
                        bl = CopyToClipboard(CType(dgPassword.DataSource, DataView)(hti.Row).Row.Item(1).ToString.Trim)
                        sbp1.Text = "Username"
                    Else
                        bl = CopyToClipboard(CType(dgPassword.DataSource, DataView)(hti.Row).Row.Item(2).ToString.Trim)
                        sbp1.Text = "Password"
                    End If
                    If bl Then
                        sbp1.Text &= " copied to clipboard"
                    Else
                        sbp1.Text &= " could not be copied to clipboard! Try again!"
                    End If
                Case Else
                    Dim strUsername As String
                    Dim strPassword As String
                    Dim strUrl As String
                    strUsername = CType(dgPassword.DataSource, DataView)(hti.Row).Row.Item(1).ToString.Trim
                    strPassword = CType(dgPassword.DataSource, DataView)(hti.Row).Row.Item(2).ToString.Trim
                    strUrl = CType(dgPassword.DataSource, DataView)(hti.Row).Row.Item(3).ToString.Trim
                    If strUrl.Length > 0 Then
                        OpenURL(strUrl, strUsername, strPassword)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The second argument True keeps the text on the clipboard after the program exits. Any
    ''' exception, as when another program holds the clipboard, yields False so callers can ask the
    ''' user to try again.
    ''' </summary>
    Private Function CopyToClipboard(ByVal strData As String) As Boolean
        Try
            Clipboard.SetDataObject(strData, True)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "Crypto Methods"
    ''' <summary>
    ''' Writes the dataset to strFile in this layout: a 64-byte SHA-512 based hash of the derived
    ''' key, a 16-byte MD5 hash of the plain XML, then the XML encrypted with Rijndael using a
    ''' 256-bit key and block. Decrypt reads the same layout in the same order. Returns False,
    ''' leaving rows unaccepted, if any step throws.
    ''' </summary>
    Private Function Encrypt(ByVal strKey As String, ByVal strFile As String) As Boolean
        Dim uencoding As New System.Text.UnicodeEncoding
        Dim arrKey() As Byte = Nothing
        Dim arrIV() As Byte = Nothing
        Dim arrKeyHash() As Byte = Nothing
        Dim arrDataHash(15) As Byte ' 128 bits = 16 bytes
        Dim msData As MemoryStream = Nothing
        Dim fsOutput As FileStream = Nothing
        Dim fsEnc As CryptoStream
        Dim rm As RijndaelManaged
        Dim bSuccess As Boolean = False

        ' A file loaded with duplicates has constraints off. Turning them on throws while
        ' duplicates remain, so such data cannot be saved until they are removed.
        If Not dsSafePass.EnforceConstraints Then
            Try
                dsSafePass.EnforceConstraints = True
            Catch ex As Exception
                Return False
            End Try
        End If

        ' The Version row is replaced before the XML is written, so each saved file carries the
        ' current program version.
        SetDataVersion()

        Try
            ' With no argument the watcher stops, so this save's own write raises no change event.
            ' It is pointed at the file again only after success.
            SetFileSystemWatcher()

            ' The password is taken as UTF-16 bytes; GenerateKeyAndIV then replaces arrKey with
            ' the 32-byte key derived from them. The key hash below is computed from that derived
            ' key.
            arrKey = uencoding.GetBytes(strKey)
            msData = New MemoryStream
            fsOutput = New FileStream(strFile, FileMode.Create, FileAccess.Write)
            rm = New RijndaelManaged
            rm.KeySize = 256
            rm.BlockSize = 256
            rm.FeedbackSize = 256
            GenerateKeyAndIV(arrKey, arrKey, arrIV)
            ' The crypto stream wraps the same file stream, so its output follows the header bytes
            ' written directly to fsOutput.
            fsEnc = New CryptoStream(fsOutput, rm.CreateEncryptor(arrKey, arrIV), CryptoStreamMode.Write)

            ' Write XML data to temporary stream
            dsSafePass.WriteXml(New XmlTextWriter(msData, System.Text.Encoding.Unicode))

            ' Write key hash to file
            arrKeyHash = GetKeyHash(arrKey)
            fsOutput.Write(arrKeyHash, 0, arrKeyHash.Length)

            ' Compute data hash
            msData.Position = 0
            ' The MD5 is taken over the whole plain XML from position 0. Decrypt recomputes it
            ' after decrypting and compares it with the stored one.
            Dim crypt As New System.Security.Cryptography.MD5CryptoServiceProvider()
            arrDataHash = crypt.ComputeHash(msData)

            ' Write data hash to file
            fsOutput.Write(arrDataHash, 0, arrDataHash.Length)

            ' Header bytes are flushed to the file before the encrypted data starts.
            fsOutput.Flush()

            ' Write data from temporary stream to file
            msData.Position = 0
            ' The XML is copied byte by byte from the memory stream into the encryptor.
            ' FlushFinalBlock then writes the padded last block; without it the file could not be
            ' decrypted.
            Dim b As Integer = msData.ReadByte
            Do While b <> -1
                fsEnc.WriteByte(CType(b, Byte))
                b = msData.ReadByte
            Loop
            fsEnc.FlushFinalBlock()
            fsEnc.Close()

            ' AcceptChanges marks every row Unchanged, so HasChanged turns False. Save callers
            ' check HasChanged to tell whether the save worked.
            dsSafePass.AcceptChanges()
            dgPassword.Refresh()

            bSuccess = True
        Catch ex As Exception
        Finally
            If Not msData Is Nothing Then
                msData.Close()
            End If
            If Not fsOutput Is Nothing Then
                fsOutput.Close()
            End If
        End Try

        If Not bSuccess Then
            Return False
        Else
            SetFileSystemWatcher(strFile)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Reads the layout Encrypt writes. The key hash rejects a wrong password before any
    ''' decryption, and the MD5 check rejects data that does not match. In both cases the rows
    ''' already loaded are kept and False is returned. Only after both checks pass are the tables
    ''' cleared and reloaded from the XML.
    ''' </summary>
    Private Function Decrypt(ByVal strKey As String, ByVal strFile As String) As Boolean
        Dim uencoding As New System.Text.UnicodeEncoding
        Dim arrKey() As Byte = Nothing
        Dim arrIV() As Byte = Nothing
        Dim arrDataHashComputed(15) As Byte
        Dim arrDataHash(15) As Byte
        Dim arrKeyHashOriginal(63) As Byte ' 512 bits = 64 bytes
        Dim fsInput As FileStream = Nothing
        Dim msData As MemoryStream = Nothing
        Dim dataStream As CryptoStream
        Dim r As RijndaelManaged
        Dim bSuccess As Boolean = False

        Try

            Cursor.Current = Cursors.WaitCursor
            sbp1.Text = "Decrypting file..."

            arrKey = uencoding.GetBytes(strKey)

            ' Unbuffered: under Mono the CryptoStream reads the file at its handle's position, past
            ' what a buffer has taken in.
            fsInput = New FileStream(strFile, FileMode.Open, FileAccess.Read, FileShare.Read, 1)

            msData = New MemoryStream
            r = New RijndaelManaged
            r.KeySize = 256
            r.BlockSize = 256
            r.FeedbackSize = 256
            ' Same derivation as in Encrypt: the password bytes in arrKey are replaced by the
            ' derived 32-byte key, and arrIV receives the IV.
            GenerateKeyAndIV(arrKey, arrKey, arrIV)
            dataStream = New CryptoStream(fsInput, r.CreateDecryptor(arrKey, arrIV), CryptoStreamMode.Read)

            ' The first 64 bytes are read straight from the file, then the 16-byte data hash, so
            ' the crypto stream's reads start at byte 80, where the ciphertext begins.
            fsInput.Read(arrKeyHashOriginal, 0, arrKeyHashOriginal.Length)

            If EqualHash(arrKeyHashOriginal, GetKeyHash(arrKey)) Then
                fsInput.Read(arrDataHash, 0, arrDataHash.Length)
                fsInput.Flush()

                Dim b As Integer = dataStream.ReadByte
                Do While b <> -1
                    msData.WriteByte(CType(b, Byte))
                    b = dataStream.ReadByte
                Loop

                msData.Position = 0

                Dim crypt As New System.Security.Cryptography.MD5CryptoServiceProvider()

                ' Compute data hash
                arrDataHashComputed = crypt.ComputeHash(msData)

                ' Check data integrity
                If EqualHash(arrDataHash, arrDataHashComputed) Then
                    ' The old rows are cleared and accepted only now, after both hashes matched,
                    ' with constraints on so duplicates in the file are caught.
                    dsSafePass.Tables("password").Rows.Clear()
                    dsSafePass.Tables("properties").Rows.Clear()
                    dsSafePass.EnforceConstraints = True
                    dsSafePass.AcceptChanges()
                    dgPassword.Enabled = False
                    msData.Position = 0
                    Using myXmlReader As XmlReader = XmlReader.Create(msData)
                        dgPassword.Enabled = False
                        Dim o As Object = dgPassword.DataSource
                        ' The grid is detached from the view while the XML loads, and restored
                        ' from o afterwards.
                        dgPassword.DataSource = Nothing
                        Try
                            ' ReadXml adds the rows into the existing tables. A duplicate key
                            ' throws, and the read is repeated with constraints off. If
                            ' re-enabling them then throws because duplicates remain, the
                            ' exception is caught and EnforceConstraints stays False, which
                            ' OpenFile reports and Encrypt refuses to save.
                            dsSafePass.ReadXml(myXmlReader)
                        Catch exPA As Exception
                            dsSafePass.EnforceConstraints = False
                            dsSafePass.ReadXml(myXmlReader)
                            Try
                                dsSafePass.EnforceConstraints = True
                            Catch exd3 As Exception

                            End Try
                        End Try

                        dgPassword.DataSource = o
                        dgPassword.Enabled = True
                    End Using

                    If CType(dgPassword.DataSource, DataView).Count > 0 Then
                        dgPassword.Reset()
                    End If
                    ' Loaded rows are accepted so a freshly opened file counts as unchanged.
                    dsSafePass.AcceptChanges()
                    bSuccess = True
                End If

                dataStream.Close()

                dgPassword.Enabled = True

            End If

        Catch ex As Exception
        Finally
            ' Runs on every outcome: the row count is updated, the status text cleared and the
            ' cursor reset.
            StatusBarRefresh()
            sbp1.Text = ""
            Cursor.Current = Cursors.Default

            If Not fsInput Is Nothing Then
                fsInput.Close()
            End If
            If Not msData Is Nothing Then
                msData.Close()
            End If
        End Try

        Return bSuccess
    End Function

    Private Sub cbbExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Compares two byte arrays element by element. Arrays of different lengths are never equal,
    ''' and two empty arrays are.
    ''' </summary>
    Private Function EqualHash(ByVal arrA() As Byte, ByVal arrB() As Byte) As Boolean
        If arrA.Length <> arrB.Length Then
            Return False
        End If
        For iInd As Integer = 0 To arrA.Length - 1
            If arrA(iInd) <> arrB(iInd) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Derives a 32-byte key and a 32-byte IV from one SHA-512 hash of arrKeyIn. Even positions go
    ''' to the key and odd ones to the IV, so hash bytes 0 and 1 become key(0) and IV(0), and bytes
    ''' 62 and 63 become key(31) and IV(31). Callers pass the same array as input and output. This
    ''' works because arrKeyIn, passed ByVal, still refers to the caller's original array after
    ''' arrKeyOut is pointed at the new one.
    ''' </summary>
    Private Sub GenerateKeyAndIV(ByVal arrKeyIn() As Byte, ByRef arrKeyOut() As Byte, ByRef arrIVOut() As Byte)
        Dim arrKeyIVHash() As Byte
        Dim arrKey(31) As Byte
        Dim arrIV(31) As Byte

        arrKeyOut = arrKey
        arrIVOut = arrIV
        Dim shaM As New System.Security.Cryptography.SHA512Managed()

        arrKeyIVHash = shaM.ComputeHash(arrKeyIn)
        For n As Integer = 0 To 31
            arrKeyOut(n) = arrKeyIVHash(n * 2)
            arrIVOut(n) = arrKeyIVHash(n * 2 + 1)
        Next

    End Sub

    ''' <summary>
    ''' Hashes the key with SHA-512, then rehashes the result repeatedly. The loop runs from 0 to
    ''' 224 plus byte 31 of the first hash modulo 64, so 225 to 288 times; the bound is fixed when
    ''' the loop starts. If that byte is 70, 70 mod 64 is 6 and the hash is taken 231 more times.
    ''' The 64-byte result is what the file header stores.
    ''' </summary>
    Private Function GetKeyHash(ByVal arrKey() As Byte) As Byte()

        Dim shaM As New System.Security.Cryptography.SHA512Managed()
        Dim arrHash As Byte() = New Byte(0) {}
        Dim arrHashOld As Byte() = shaM.ComputeHash(arrKey)
        Dim n As Integer
        For n = 0 To 224 + CInt(arrHashOld(31) Mod 64)
            arrHash = shaM.ComputeHash(arrHashOld)
            arrHashOld = arrHash
        Next

        Return arrHash
    End Function
#End Region

#Region "File Method"

    ''' <summary>
    ''' Asks about unsaved changes first. Answering Yes saves, and if rows are still unaccepted
    ''' afterwards, as after a failed or cancelled save, the open is abandoned. The same pattern
    ''' guards New, recent files, .sap links and closing.
    ''' </summary>
    Private Sub cbbOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dr As DialogResult

        If HasChanged() Then
            dr = MessageBox.Show("The data has changed. Do you want to save the changes?", "SafePass", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
            If dr = DialogResult.Cancel Then
                Exit Sub
            End If
            If dr = DialogResult.Yes Then
                cbbSave_Click(Nothing, Nothing)
                If HasChanged() Then Exit Sub
            End If
        End If
        If ofdMain.ShowDialog = DialogResult.OK Then
            OpenFile(ofdMain.FileName)
            sbp1.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Tries to decrypt strFile, asking for the password unless strPasswordNew is given, as for a
    ''' .sap link. A failure offers Retry, which clears the given password so the dialog is shown.
    ''' Cancelling the dialog leaves the password Nothing and ends the loop, with the old document
    ''' still loaded.
    ''' </summary>
    Private Sub OpenFile(ByVal strFile As String, Optional ByVal strPasswordNew As String = Nothing)
        Dim f As New FormPassword
        Dim blnAgain As Boolean = False
        dgPassword.UnselectAll()
        ' The caption shows the file being opened while the dialog is up. After the loop it is set
        ' back to strFilename, which is still the old file if opening failed.
        dgPassword.CaptionText = strFile

        Do
            blnAgain = False
            If strPasswordNew Is Nothing Then
                If f.ShowDialog() = DialogResult.OK Then
                    strPasswordNew = f.tbPassword.Text
                End If
            End If
            If strPasswordNew IsNot Nothing Then
                If Not Decrypt(strPasswordNew, strFile) Then
                    ' failed
                    If MessageBox.Show("Decryption failed! File could not be opened.", "Open", MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation) = DialogResult.Retry Then
                        blnAgain = True
                        f.tbPassword.Clear()
                        f.tbPassword.Select()
                        strPasswordNew = Nothing
                    End If
                Else
                    ' success
                    strPassword = strPasswordNew
                    ' Assigning the property records the file's write time and starts the watcher
                    ' on it.
                    strFilename = strFile
                    RegistryData.SetValue("Last File", strFile)
                    rflFiles.Add(strFile)
                    Me.cbmRecentFiles_Refresh()
                    Me.SetRefreshIcon(False)
                    Refresh()
                    ' Decrypt leaves EnforceConstraints False when the file held duplicate rows.
                    If Not dsSafePass.EnforceConstraints Then
                        MessageBox.Show("The file contains duplicates. Remove all duplicates and save the file.", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End If
        Loop While blnAgain
        dgPassword.CaptionText = strFilename
    End Sub

    ''' <summary>
    ''' Asks for a path and a new password, encrypts to that path, and adopts both as the current
    ''' document on success. A failed encryption can be retried with another password; cancelling
    ''' either dialog changes nothing.
    ''' </summary>
    Private Sub cbbSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If sfdMain.ShowDialog = DialogResult.OK Then
            Dim f As New FormPassword(True, "Password")
            Dim blnAgain As Boolean = False
            Do
                blnAgain = False
                If f.ShowDialog = DialogResult.OK Then
                    If Not Encrypt(f.tbPassword.Text, sfdMain.FileName) Then
                        If MessageBox.Show("Encryption failed! File could not be saved.", "Save", MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation) = DialogResult.Retry Then
                            blnAgain = True
                            f.tbPassword.Clear()
                            f.tbPassword.Select()
                        Else
                            blnAgain = False
                        End If
                    Else
                        strPassword = f.tbPassword.Text
                        strFilename = sfdMain.FileName

                        RegistryData.SetValue("Last File", strFilename)
                        rflFiles.Add(strFilename)
                        Me.cbmRecentFiles_Refresh()
                        dgPassword.CaptionText = strFilename
                        sbp1.Text = "File saved"
                    End If
                Else
                    blnAgain = False
                End If
            Loop While blnAgain
        End If
    End Sub

    ''' <summary>
    ''' Without a known password or file name, Save behaves as Save As.
    ''' </summary>
    Private Sub cbbSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If strPassword.Length = 0 Or strFilename.Length = 0 Then
            cbbSaveAs_Click(Nothing, Nothing)
            Exit Sub
        End If
        ' A last write time that differs from the recorded one means the file was written
        ' elsewhere since it was opened, saved or refreshed. The user must confirm before it is
        ' overwritten, with Cancel as the default. A recorded Date.MinValue, meaning the file did
        ' not exist, skips the check.
        If dtLastWriteTime > Date.MinValue And dtLastWriteTime <> New System.IO.FileInfo(strFilename).LastWriteTime Then
            If MessageBox.Show("The file has been changed by someone else since you opened it. Changes made by other users may be lost." & vbNewLine & vbNewLine & "Do you really want to overwrite?", "SafePass", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Cancel Then
                Exit Sub
            End If
        End If

        If Not Encrypt(strPassword, strFilename) Then
            MessageBox.Show("Encryption failed! File could not be saved.", "Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The new write time is recorded so this save is not taken for an outside change.
        UpdateLastWriteTime(strFilename)
        sbp1.Text = "File saved"

    End Sub

    ''' <summary>
    ''' Adds rows from tab-separated lines. Fields 0 to 3 fill title, username, password and URL,
    ''' and missing fields become empty. Because the split is limited to five parts, anything after
    ''' the fourth tab is ignored. For Mail, joe and pw separated by tabs, the URL is empty. A line
    ''' with an empty title, or a duplicate row, counts as not imported; a fully empty line is
    ''' skipped without counting.
    ''' </summary>
    Private Sub Import(ByVal strInput As String)
        Dim reader As StringReader
        Dim str As String()
        Dim dr As DataRow
        Dim strLine As String
        Dim iMaxIndex As Integer
        Dim iRowsImported As Integer
        Dim iRowCount As Integer
        Dim iRowsNotImported As Integer

        Cursor.Current = Cursors.WaitCursor
        sbp1.Text = "Importing file..."

        dgPassword.UnselectAll()
        ' While the grid is disabled StatusBarRefresh does nothing, so the row count is updated
        ' once at the end instead of per row.
        dgPassword.Enabled = False
        dgPassword.blnEditMode = True

        reader = New StringReader(strInput)

        While reader.Peek > -1
            strLine = reader.ReadLine

            str = strLine.Split(vbTab.ToCharArray(), 5)
            iMaxIndex = str.GetUpperBound(0)
            dr = dsSafePass.Tables("password").NewRow

            For iRowCount = 0 To 3
                If iMaxIndex >= iRowCount Then
                    dr(iRowCount) = str(iRowCount)
                Else
                    dr(iRowCount) = ""
                End If
            Next
            ' Rows.Add throws for a row that duplicates another's four fields; it is counted as
            ' not imported and the loop continues.
            If CStr(dr.Item(0)).Length > 0 Then
                Try
                    dsSafePass.Tables("password").Rows.Add(dr)
                    iRowsImported += 1
                Catch exd1 As Exception
                    iRowsNotImported += 1
                End Try
            ElseIf CStr(dr(0) & dr(1) & dr(2) & dr(3)).Length <> 0 Then
                iRowsNotImported += 1
            End If
        End While
        dgPassword.blnEditMode = False
        dgPassword.Enabled = True

        StatusBarRefresh()
        sbp1.Text = CStr(iRowsImported) & " row" & IIf(iRowsImported > 1, "s", "") & " imported"

        If iRowsNotImported > 0 Then
            sbp1.Text &= " (" & CStr(iRowsNotImported) & " row" & IIf(iRowsNotImported > 1, "s", "") & " could not be imported.)"
        End If

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub cbbImportFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ofdImport.ShowDialog = DialogResult.OK Then
            Dim reader As StreamReader = Nothing
            Try
                ' The file is read in the system's default ANSI code page, the same encoding
                ' Export writes.
                reader = New StreamReader(ofdImport.FileName, System.Text.Encoding.Default)
                Import(reader.ReadToEnd)
            Catch ex As Exception
                MessageBox.Show("File could not be opened.", "Open", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                If reader IsNot Nothing Then reader.Close()
            End Try

        End If

    End Sub

    Private Sub cbbImportClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Import(Clipboard.GetText)
    End Sub


    ''' <summary>
    ''' Writes every table row, filtered or not, sorted by title, as four tab-separated fields per
    ''' line in the default encoding, which is the layout Import reads.
    ''' </summary>
    Private Sub cbbExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If sfdExport.ShowDialog = DialogResult.OK Then
            Dim intRows As Integer = 0
            Dim fs As FileStream
            Dim writer As StreamWriter

            Try
                fs = New FileStream(sfdExport.FileName, FileMode.Create)
                ' The file is closed on a write error too; a second error as it closes is caught below.
                Using fs
                    writer = New StreamWriter(fs, System.Text.Encoding.Default)

                    For Each dr As DataRow In dsSafePass.Tables("password").Select("", "Title")
                        writer.WriteLine(dr.Item(0) & vbTab & dr.Item(1) & vbTab & dr.Item(2) & vbTab & dr.Item(3))
                        intRows += 1
                    Next

                    writer.Flush()

                    writer.Close()
                    fs.Close()
                End Using

                sbp1.Text = CStr(intRows) & " row" & IIf(intRows > 1, "s", "") & " exported"

            Catch ex As Exception
                MessageBox.Show("File could not be saved.", "Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Starts an empty document after the unsaved-changes check. With no password and no file name,
    ''' the watcher stops and the next Save asks for both. AcceptChanges after clearing leaves no
    ''' pending deletions for HasChanged to see.
    ''' </summary>
    Private Sub cbbNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If HasChanged() Then
            Dim dr As DialogResult = MessageBox.Show("The data has changed. Do you want to save the changes?", "SafePass", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
            If dr = DialogResult.Cancel Then
                Exit Sub
            End If
            If dr = DialogResult.Yes Then
                cbbSave_Click(Nothing, Nothing)
                If HasChanged() Then Exit Sub
            End If
        End If
        dgPassword.UnselectAll()
        strPassword = ""
        strFilename = ""
        sbp1.Text = ""
        dgPassword.CaptionText = ""
        dgPassword.blnEditMode = True
        dsSafePass.Tables("password").Rows.Clear()
        dsSafePass.Tables("properties").Rows.Clear()
        dsSafePass.AcceptChanges()
        dgPassword.blnEditMode = False
    End Sub

    ''' <summary>
    ''' The clicked button's text is the file path. CheckFile decides whether it can be opened; when
    ''' it cannot, the menu is rebuilt after the message.
    ''' </summary>
    Private Sub cbbRecentFileList_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim _mnu As Reflector.UserInterface.CommandBarButton = CType(sender, Reflector.UserInterface.CommandBarButton)
        If rflFiles.CheckFile(_mnu.Text, True) Then
            If HasChanged() Then
                Dim dr As DialogResult = MessageBox.Show("The data has changed. Do you want to save the changes?", "SafePass", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
                If dr = DialogResult.Cancel Then
                    Exit Sub
                End If
                If dr = DialogResult.Yes Then
                    cbbSave_Click(Nothing, Nothing)
                    If HasChanged() Then Exit Sub
                End If
            End If
            OpenFile(_mnu.Text)
        Else
            MessageBox.Show(_mnu.Text & " does not exist.", "Open", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.cbmRecentFiles_Refresh()
        End If
    End Sub

#End Region

#Region "Some bottons"

    ''' <summary>
    ''' Reloads the open file from disk with the stored password, stops the blinking and records the
    ''' new write time. With no file open, only the grid is refreshed.
    ''' </summary>
    Private Sub cbbRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If strPassword.Length > 0 And strFilename.Length > 0 Then
            If Not Decrypt(strPassword, strFilename) Then
                MessageBox.Show("Decryption failed! File could not be opened.", "Open", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Else
                SetRefreshIcon(False)
                UpdateLastWriteTime(strFilename)
            End If
        End If
        Refresh()
    End Sub

    ''' <summary>
    ''' The copy handlers read alSelected(0); they are enabled only when exactly one row is
    ''' selected.
    ''' </summary>
    Private Sub cbbCopyUsername_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If CopyToClipboard(CType(dgPassword.DataSource, DataView)(CInt(dgPassword.alSelected(0))).Row.Item(1).ToString.Trim) Then
            sbp1.Text = "Username copied to clipboard"
        Else
            sbp1.Text = "Username could not be copied to clipboard! Try again!"
        End If
    End Sub

    Private Sub cbbCopyPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If CopyToClipboard(CType(dgPassword.DataSource, DataView)(CInt(dgPassword.alSelected(0))).Row.Item(2).ToString.Trim) Then
            sbp1.Text = "Password copied to clipboard"
        Else
            sbp1.Text = "Password could not be copied to clipboard! Try again!"
        End If
    End Sub

    Private Sub cbbCopyURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If CopyToClipboard(CType(dgPassword.DataSource, DataView)(CInt(dgPassword.alSelected(0))).Row.Item(3).ToString.Trim) Then
            sbp1.Text = "URL copied to clipboard"
        Else
            sbp1.Text = "URL could not be copied to clipboard! Try again!"
        End If
    End Sub

    Private Sub cbbOpenUrl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dr As DataRow
        dr = CType(dgPassword.DataSource, DataView)(CInt(dgPassword.alSelected(0))).Row
        OpenURL(dr(3).ToString.Trim, dr(1).ToString.Trim, dr(2).ToString.Trim)
    End Sub

    ''' <summary>
    ''' After the options dialog is confirmed, display column 2 is remapped to the mask or the real
    ''' password, and the recent-files menu is rebuilt, since both settings can change there.
    ''' </summary>
    Private Sub cbbOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim f As New FormOptions(rflFiles)
        f.Owner = Me
        If f.ShowDialog(Me) = DialogResult.OK Then
            ' GetValue returns an Object, which is converted to Boolean here.
            If RegistryData.GetValue("Hide Password") Then
                dgPassword.TableStyles(0).GridColumnStyles(2).MappingName = "PasswordX"
            Else
                dgPassword.TableStyles(0).GridColumnStyles(2).MappingName = "Password"
            End If
            ' Mono keeps reading the previous column until the descriptor is cleared.
            dgPassword.TableStyles(0).GridColumnStyles(2).PropertyDescriptor = Nothing
            Me.cbmRecentFiles_Refresh()
        End If
        f = Nothing

    End Sub

    ''' <summary>
    ''' Only the stored password changes. Assigning the first row's title to itself marks that row
    ''' Modified, so HasChanged reports a change, the user is asked to save, and the next save uses
    ''' the new password. With no rows, nothing is marked.
    ''' </summary>
    Private Sub cbbChangePassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim f As New FormPassword(True, "Password")

        If f.ShowDialog = DialogResult.OK Then
            strPassword = f.tbPassword.Text
            If dsSafePass.Tables("password").Rows.Count > 0 Then
                dsSafePass.Tables("password").Rows(0)("Title") = dsSafePass.Tables("password").Rows(0)("Title")
            End If
        End If
    End Sub

    Private Sub cbbAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim f As New FormAbout
        f.ShowDialog(Me)
        f = Nothing
    End Sub

#End Region

#Region "Form Closing"
    ''' <summary>
    ''' Only the password table counts. Properties rows are accepted when written and never make
    ''' this True.
    ''' </summary>
    Private Function HasChanged() As Boolean
        For Each dr As DataRow In dsSafePass.Tables("password").Rows
            If dr.RowState <> DataRowState.Unchanged Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' If the user answers Yes and the save still leaves rows unaccepted, the close is cancelled.
    ''' Only when closing goes ahead are the checkbox settings and recent files stored, the hotkey
    ''' released, the tray icon disposed and any stored remote desktop credential removed.
    ''' </summary>
    Protected Overloads Overrides Sub OnClosing(ByVal e As CancelEventArgs)

        Dim buttonPressed As DialogResult

        If HasChanged() Then
            buttonPressed = MessageBox.Show("The data has changed. Do you want to save the changes?", "SafePass", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
            If buttonPressed = DialogResult.Cancel Then
                e.Cancel = True
            ElseIf buttonPressed = DialogResult.Yes Then
                cbbSave_Click(Nothing, Nothing)
                e.Cancel = HasChanged()
            End If
        End If

        If Not e.Cancel Then
            RegistryData.SetValue(Me.cbTitle.Tag, RegistryData.FromBool(Me.cbTitle.Checked))
            RegistryData.SetValue(Me.cbUsername.Tag, RegistryData.FromBool(Me.cbUsername.Checked))
            RegistryData.SetValue(Me.cbPassword.Tag, RegistryData.FromBool(Me.cbPassword.Checked))
            RegistryData.SetValue(Me.cbUrl.Tag, RegistryData.FromBool(Me.cbUrl.Checked))

            rflFiles.Save()
            hKeyRestore.Unregister()
            ' Under Mono the finalizer of an undisposed tray icon can keep the process from ending.
            niTray.Dispose()

            If strLastRDPTarget <> "" Then
                System.Diagnostics.Process.Start("cmdkey.exe", "/delete:" & QuoteArgument("TERMSRV/" & strLastRDPTarget))
            End If
        End If
    End Sub

#End Region

#Region "OpenURL"
    Public Sub OpenURL(ByVal strURL As String, Optional ByVal strUsername As String = "", Optional ByVal strPassword As String = "")
        Try
            If strURL.StartsWith("rdp://") Then
                Dim strRDP As String = strURL.Replace("rdp://", "")
                Dim strTargetname As String

                If strRDP.IndexOf(":") > -1 Then
                    strTargetname = strRDP.Substring(0, strRDP.IndexOf(":"))
                Else
                    strTargetname = strRDP
                End If
                If strLastRDPTarget <> "" And strLastRDPTarget <> strTargetname Then
                    ' Clenup previous target
                    System.Diagnostics.Process.Start("cmdkey.exe", "/delete:" & QuoteArgument("TERMSRV/" & strLastRDPTarget))
                End If
                ' Save current target, remove later
                strLastRDPTarget = strTargetname
                ' Add current credentials
                System.Diagnostics.Process.Start("cmdkey.exe", "/generic:" & QuoteArgument("TERMSRV/" & strTargetname) & " /user:" & QuoteArgument(strUsername) & " /pass:" & QuoteArgument(strPassword))
                System.Diagnostics.Process.Start("mstsc.exe", "/v " & QuoteArgument(strTargetname))
            ElseIf IO.Path.GetExtension(strURL) = ".sap" Then
                If Not IO.File.Exists(strURL) Then
                    ' A relative .sap path not found as given is taken relative to the current
                    ' file's folder: with C:\vault\main.sap open, work.sap becomes
                    ' C:\vault\work.sap.
                    If Not IO.Path.IsPathRooted(strURL) Then
                        strURL = IO.Path.Combine(IO.Path.GetDirectoryName(strFilename), strURL)
                    End If
                End If
                If IO.File.Exists(strURL) Then
                    If HasChanged() Then
                        'save current file?
                        Dim dr As DialogResult = MessageBox.Show("The data has changed. Do you want to save the changes?", "SafePass", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
                        If dr = DialogResult.Cancel Then
                            Exit Sub
                        End If
                        If dr = DialogResult.Yes Then
                            cbbSave_Click(Nothing, Nothing)
                            If HasChanged() Then Exit Sub
                        End If
                    End If
                    OpenFile(strURL, strPassword)
                End If
            Else
                If RegistryData.GetValue("Use Default Browser", True) Then
                    ' Mono 6 does not hand a URL given to Process.Start to the desktop's opener: xdg-open gets it.
                    If Type.GetType("Mono.Runtime") IsNot Nothing Then
                        System.Diagnostics.Process.Start("xdg-open", QuoteArgument(strURL))
                    Else
                        System.Diagnostics.Process.Start(strURL)
                    End If
                Else
                    ' With the default browser turned off, Internet Explorer is started through
                    ' the shell with the URL as one quoted argument.
                    Dim psi As New System.Diagnostics.ProcessStartInfo With {
                        .FileName = "iexplore.exe",
                        .Arguments = QuoteArgument(strURL),
                        .UseShellExecute = True
                    }
                    System.Diagnostics.Process.Start(psi)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(strURL & " could not be opened.", "URL", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Quotes one argument so the Windows command-line parser reads it back unchanged. Backslashes
    ''' before a quote are doubled and one more escapes the quote, backslashes before the closing
    ''' quote are doubled, and all others stay single. C:\dir\ becomes "C:\dir\\", a"b becomes
    ''' "a\"b", and an empty string becomes "".
    ''' </summary>
    Private Shared Function QuoteArgument(ByVal strArg As String) As String
        Dim sbArg As New StringBuilder("""")
        Dim iBackslashes As Integer = 0
        For Each c As Char In strArg
            If c = "\"c Then
                iBackslashes += 1
            ElseIf c = """"c Then
                sbArg.Append("\"c, iBackslashes * 2 + 1)
                sbArg.Append(c)
                iBackslashes = 0
            Else
                sbArg.Append("\"c, iBackslashes)
                sbArg.Append(c)
                iBackslashes = 0
            End If
        Next
        sbArg.Append("\"c, iBackslashes * 2)
        sbArg.Append(""""c)
        Return sbArg.ToString()
    End Function

#End Region

#Region "Filter"
    Private Sub tbSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSearch.TextChanged
        Filter()
    End Sub

    ''' <summary>
    ''' Each space-separated word must match in at least one checked column: words are joined with
    ''' AND, columns with OR. Searching mail joe with Title and URL checked gives (Title LIKE
    ''' '*mail*' OR URL LIKE '*mail*') AND (Title LIKE '*joe*' OR URL LIKE '*joe*'). Empty words
    ''' from repeated spaces are skipped, and with no column checked the filter is empty, so every
    ''' row shows.
    ''' </summary>
    Private Sub Filter()
        Dim aWordsToSearchFor() As String = tbSearch.Text.Split(New Char() {" "c})
        Dim strFilter As String = ""
        Dim blnPreviousData As Boolean

        dgPassword.UnselectAll()
        For Each strWord As String In aWordsToSearchFor
            blnPreviousData = False
            If strWord.Trim.Length > 0 _
                                AndAlso (cbTitle.Checked _
                                OrElse cbUsername.Checked _
                                OrElse cbPassword.Checked _
                                OrElse cbUrl.Checked) Then

                If strFilter.Length > 0 Then
                    strFilter &= " AND "
                End If

                ' Square brackets, * and % have special meaning in a DataView LIKE, so each is
                ' wrapped in brackets to match literally, and single quotes are doubled for the
                ' string literal. For example, 50% becomes 50[%].
                strWord = Regex.Replace(strWord, "[\[\]*%]", "[$0]").Replace("'", "''")
                strFilter &= "("
                If cbTitle.Checked Then
                    strFilter &= "Title LIKE '*" & strWord & "*'"
                    blnPreviousData = True
                End If
                If cbUsername.Checked Then
                    strFilter &= IIf(blnPreviousData, " OR ", "") & "Username LIKE '*" & strWord & "*'"
                    blnPreviousData = True
                End If
                If cbPassword.Checked Then
                    strFilter &= IIf(blnPreviousData, " OR ", "") & "Password LIKE '*" & strWord & "*'"
                    blnPreviousData = True
                End If
                If cbUrl.Checked Then
                    strFilter &= IIf(blnPreviousData, " OR ", "") & "URL LIKE '*" & strWord & "*'"
                End If
                strFilter &= ")"

            End If
        Next

        dgPassword.blnEditMode = True
        CType(dgPassword.DataSource, DataView).RowFilter = strFilter
        dgPassword.blnEditMode = False
    End Sub

    Private Sub btClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btClear.Click
        dgPassword.UnselectAll()
        dgPassword.blnEditMode = True
        CType(dgPassword.DataSource, DataView).RowFilter = ""
        dgPassword.blnEditMode = False
        tbSearch.Text = ""
        tbSearch.Focus()
    End Sub

#End Region

#Region "Status Bar"
    Protected Sub dgPassword_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
        StatusBarRefresh()
    End Sub

    ''' <summary>
    ''' The count is taken from the view, so filtered-out rows are not included. It is skipped while
    ''' the grid is disabled during loads and imports.
    ''' </summary>
    Private Sub StatusBarRefresh()
        If dgPassword.Enabled Then
            sbp2.Text = "Rows: " & CType(dgPassword.DataSource, DataView).Count
        End If
    End Sub

#End Region

#Region "ToolsMenu"
    ''' <summary>
    ''' Item 0 of the Tools menu is Change password, which needs a file name.
    ''' </summary>
    Protected Sub cbmTools_DropDown(ByVal sender As Object, ByVal e As System.EventArgs)
        If strFilename.Length = 0 Then
            CType(cbMenu.Items(1), Reflector.UserInterface.CommandBarMenu).Items(0).IsEnabled = False
        Else
            CType(cbMenu.Items(1), Reflector.UserInterface.CommandBarMenu).Items(0).IsEnabled = True
        End If
    End Sub
#End Region

#Region "DataVersion"
    ''' <summary>
    ''' Replaces any Version rows in properties with one holding the product version without its
    ''' last part, and accepts the change on that table alone.
    ''' </summary>
    Private Sub SetDataVersion()
        Dim dr As DataRow
        Dim drow() As DataRow

        ' Remove all Version rows
        drow = dsSafePass.Tables("properties").Select("Name ='Version'")
        Dim n As Integer

        For n = 0 To drow.Length - 1
            drow(n).Delete()
        Next

        ' Add new row
        dr = dsSafePass.Tables("properties").NewRow
        dr("Name") = "Version"
        dr("Value") = Application.ProductVersion.Substring(0, Application.ProductVersion.LastIndexOf("."))
        dsSafePass.Tables("properties").Rows.Add(dr)

        dsSafePass.Tables("properties").AcceptChanges()
    End Sub

    ''' <summary>
    ''' Returns "0" when no Version row exists.
    ''' </summary>
    Private Function GetDataVersion() As String
        Dim drow() As DataRow
        drow = dsSafePass.Tables("properties").Select("Name ='Version'")
        If drow.GetUpperBound(0) < 0 Then
            Return "0"
        Else
            Return CStr(drow(0).Item("Value"))
        End If
    End Function
#End Region

#Region "Check box changed"
    Private Sub cbTitle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTitle.CheckedChanged
        Filter()
    End Sub

    Private Sub cbUsername_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUsername.CheckedChanged
        Filter()
    End Sub

    Private Sub cbPassword_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbPassword.CheckedChanged
        Filter()
    End Sub

    Private Sub cbUrl_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUrl.CheckedChanged
        Filter()
    End Sub

#End Region

#Region "SysTray"
    Private Sub miClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miClose.Click
        Me.Close()
    End Sub

    Private Sub niTray_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles niTray.DoubleClick
        RestoreWindow()
    End Sub

    ''' <summary>
    ''' The hotkey toggles: a minimized or tray window is restored, and a visible one is minimized.
    ''' </summary>
    Private Sub hKeyRestore_HotKeyPressed1(ByVal iModifiers As Integer, ByVal iKey As Integer) Handles hKeyRestore.HotKeyPressed
        If Me.WindowState = FormWindowState.Minimized Or Not Me.ShowInTaskbar Then
            RestoreWindow()
        Else
            Me.WindowState = FormWindowState.Minimized
        End If
    End Sub

    ''' <summary>
    ''' Restores from minimized or tray, first asking for the file password when Prompt For Password
    ''' is set and a password is known. The typed text must equal strPassword. A wrong one offers
    ''' Retry, and cancelling either dialog leaves the window hidden.
    ''' </summary>
    Private Sub RestoreWindow()
        ' ShowInTaskbar is False only in the tray, where Mono's recreated window reports Normal.
        If Me.WindowState = FormWindowState.Minimized Or Not Me.ShowInTaskbar Then
            Dim f As New FormPassword(False, Application.ProductName)
            f.ShowInTaskbar = True
            f.StartPosition = FormStartPosition.CenterScreen
            Dim blnAgain As Boolean
            Dim blnCorrectPassword As Boolean = False

            If RegistryData.GetValue("Prompt For Password") Then
                Do
                    blnAgain = False
                    Dim res As DialogResult = DialogResult.None
                    If strPassword.Length > 0 Then
                        Me.Activate()
                        res = f.ShowDialog()
                    End If
                    ' With no password known, the check passes without showing the dialog.
                    If (res = DialogResult.OK And f.tbPassword.Text = strPassword) Or strPassword.Length = 0 Then
                        blnCorrectPassword = True
                    ElseIf res = DialogResult.OK Then
                        If MessageBox.Show("Wrong password", Application.ProductName, MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation) = DialogResult.Retry Then
                            f.tbPassword.Clear()
                            f.tbPassword.Select()
                            blnAgain = True
                        End If
                    End If
                Loop Until blnAgain = False
            Else
                blnCorrectPassword = True
            End If

            If blnCorrectPassword Then
                Me.WindowState = FormWindowState.Normal
                Me.ShowInTaskbar = True
                ' Mono stacks the children of the window it recreates in reverse order, the group box
                ' over the grid: each is brought to the front again, the last one first.
                For Each c As Control In Me.Controls.Cast(Of Control)().Reverse().ToArray()
                    c.BringToFront()
                Next
                Me.niTray.Visible = False
                Me.Activate()
            End If
        End If
    End Sub
#End Region

#Region "CheckVersion"
    ''' <summary>
    ''' Errors and timeouts are ignored. Otherwise the dialog appears only when the reported version
    ''' is strictly newer than the running one.
    ''' </summary>
    Private Sub CheckVersionResponseHandler(ByVal strVersion As String, ByVal blnError As Boolean, ByVal blnTimeout As Boolean)
        If blnError Or blnTimeout Then
            ' Do nothing
        Else
            Dim vThis As New Version(Application.ProductVersion)
            Dim vNew As New Version(strVersion)

            If vNew.CompareTo(vThis) > 0 Then
                ' A new version has been found, tell the user
                Dim f As New FormNewVersion(vNew.ToString)
                f.ShowDialog(Me)
            End If
        End If
    End Sub

#End Region

#Region "FileSystemWatcher"

    ''' <summary>
    ''' The SynchronizingObject makes Changed run on the form's thread. The filter is the exact file
    ''' name in its folder, and only last-write changes are watched.
    ''' </summary>
    Private Sub SetFileSystemWatcher(Optional ByVal strFile As String = "")
        If strFile <> "" Then
            fsw.SynchronizingObject = Me
            fsw.Path = System.IO.Path.GetDirectoryName(strFile)
            fsw.Filter = System.IO.Path.GetFileName(strFile)
            fsw.NotifyFilter = IO.NotifyFilters.LastWrite
            fsw.EnableRaisingEvents = True
        Else
            fsw.EnableRaisingEvents = False
        End If
    End Sub

    ''' <summary>
    ''' Each write to the watched file is checked against the recorded time: a different time starts
    ''' the blinking, and the recorded one stops it.
    ''' </summary>
    Private Sub fsw_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fsw.Changed
        If dtLastWriteTime <> New System.IO.FileInfo(strFilename).LastWriteTime Then
            SetRefreshIcon(True)
        Else
            SetRefreshIcon(False)
        End If
    End Sub

    Private Sub SetRefreshIcon(ByVal blnBlink As Boolean)
        If blnBlink Then
            Me.t.Enabled = True
        Else
            Me.t.Enabled = False
            Me.cbbRefresh.Image = Me.appImages.Icon("Refresh")
            Me.cbToolbar.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The Is test compares image objects, so the toggle depends on Icon returning the same object
    ''' for the same name.
    ''' </summary>
    Private Sub t_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles t.Tick
        If Me.cbbRefresh.Image Is Me.appImages.Icon("Refresh") Then
            Me.cbbRefresh.Image = Me.appImages.Icon("Empty")
        Else
            Me.cbbRefresh.Image = Me.appImages.Icon("Refresh")
        End If
        Me.cbToolbar.Refresh()
    End Sub

    ''' <summary>
    ''' Called when the file is opened, saved or refreshed. A missing file records Date.MinValue,
    ''' which Save treats as having no time to compare.
    ''' </summary>
    Private Sub UpdateLastWriteTime(ByVal strFilename As String)
        If System.IO.File.Exists(strFilename) Then
            dtLastWriteTime = (New System.IO.FileInfo(strFilename)).LastWriteTime
        Else
            dtLastWriteTime = Date.MinValue
        End If
        SetRefreshIcon(False)

    End Sub
#End Region

End Class
