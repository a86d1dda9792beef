' Options dialog that loads settings from RegistryData into its controls, shows one settings panel
' per tree node, captures a global hotkey from keystrokes and writes everything back when OK is
' pressed. Each checkbox's Tag holds its registry value name, so loading and saving use the same
' key for each control. While the dialog is open, the owner's restore hotkey is unregistered if it
' is enabled. It is registered again in OnClosing from whatever the registry holds at that point.
' Me.Owner must be a FormMain, because Load, OnClosing and the clear button all cast to it.
Imports System.Windows.Forms
Imports System.IO
Public Class FormOptions
  Inherits System.Windows.Forms.Form

#Region "Form Code"
  ''' <summary>
  ''' Last captured hotkey. It is loaded from the registry on Load and replaced by every KeyDown in
  ''' tbHotKey1, but it is written back only when OK is pressed with hotkeys enabled and a non-empty
  ''' hotkey text.
  ''' </summary>
  Private kHotKey1Modifiers As Keys
  Private kHotKey1Keys As Keys
  ''' <summary>
  ''' Set only by the second constructor; the clear button empties this list and then asks the owner
  ''' to refresh its display of it.
  ''' </summary>
  Private rfl As RecentFileList

#End Region

#Region " Windows Form Designer generated code "

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

#End Region

  Public Sub New(ByRef rfl As RecentFileList)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    Me.rfl = rfl
  End Sub

  ''' <summary>
  ''' The tree's node order is fixed here because tvOptions_AfterSelect picks panels by index:
  ''' Nodes(0).Nodes(0), (1) and (2) are Global Hotkey, Privacy and Update. Selecting the root fires
  ''' AfterSelect, which shows gbGeneral.
  ''' </summary>
  Private Sub FormOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    tvOptions.ShowPlusMinus = False
    tvOptions.ShowRootLines = False
    tvOptions.Nodes.Clear()
    tvOptions.Nodes.Add("General")
    tvOptions.Nodes(0).Nodes.Add("Global Hotkey")
    tvOptions.Nodes(0).Nodes.Add("Privacy")
    tvOptions.Nodes(0).Nodes.Add("Update")
    tvOptions.ExpandAll()
    tvOptions.HideSelection = False
    tvOptions.SelectedNode = tvOptions.Nodes(0)


    ' A default of Nothing converts to False, so a missing value leaves the box unchecked.
    cbOpenLast.Checked = CType(RegistryData.GetValue(cbOpenLast.Tag, Nothing), Boolean)
    cbMinimizeToSysTray.Checked = CType(RegistryData.GetValue(cbMinimizeToSysTray.Tag, Nothing), Boolean)
    cbPromptForPassword.Checked = CType(RegistryData.GetValue(cbPromptForPassword.Tag, Nothing), Boolean)
    ' Setting Checked raises CheckedChanged only when the value changes, so the handler is called
    ' directly to sync dependent controls even when it stays unchanged.
    cbMinimizeToSysTray_CheckedChanged(Me, Nothing)
    cbDefaultBrowser.Checked = CType(RegistryData.GetValue(cbDefaultBrowser.Tag, True), Boolean)
    'initialize hotkey controls
    cbEnableHotkey.Checked = CBool(RegistryData.GetValue(cbEnableHotkey.Tag, False))
    cbEnableHotkey_CheckedChanged(Me, Nothing)
    ' Values are stored as decimal strings; for example, Ctrl+Shift+F5 is saved as 196608 and 116.
    ' The default 0 is Keys.None, which ShowHotKey rejects, so the box shows empty.
    kHotKey1Modifiers = CType(CInt(RegistryData.GetValue("HotKey1 Modifier", 0)), Keys)
    kHotKey1Keys = CType(CInt(RegistryData.GetValue("HotKey1 KeyCode", 0)), Keys)
    ShowHotKey(kHotKey1Modifiers, kHotKey1Keys, tbHotKey1)
    'disable hotkey when editing in options
    If cbEnableHotkey.Checked Then
      CType(Me.Owner, FormMain).hKeyRestore.Unregister()
    End If

    cbHidePassword.Checked = CBool(RegistryData.GetValue(cbHidePassword.Tag, Nothing))
    cbRecentFileList.Checked = CBool(RegistryData.GetValue(cbRecentFileList.Tag, True))
    cbCheckUpdate.Checked = CBool(RegistryData.GetValue(cbCheckUpdate.Tag, Nothing))


  End Sub

  Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
    RegistryData.SetValue(cbOpenLast.Tag, RegistryData.FromBool(cbOpenLast.Checked))
    RegistryData.SetValue(cbMinimizeToSysTray.Tag, RegistryData.FromBool(cbMinimizeToSysTray.Checked))
    RegistryData.SetValue(cbPromptForPassword.Tag, RegistryData.FromBool(cbPromptForPassword.Checked))
    RegistryData.SetValue(cbDefaultBrowser.Tag, RegistryData.FromBool(cbDefaultBrowser.Checked))
    RegistryData.SetValue(cbEnableHotkey.Tag, RegistryData.FromBool(cbEnableHotkey.Checked))
    ' An empty tbHotKey1 means no acceptable key was captured, so the stored hotkey is deleted
    ' rather than saved.
    If cbEnableHotkey.Checked And tbHotKey1.Text.Trim.Length > 0 Then
      RegistryData.SetValue("HotKey1 Modifier", [Enum].Format(GetType(Keys), kHotKey1Modifiers, "d"))
      RegistryData.SetValue("HotKey1 KeyCode", [Enum].Format(GetType(Keys), kHotKey1Keys, "d"))
    Else
      RegistryData.DeleteValue("HotKey1 Modifier")
      RegistryData.DeleteValue("HotKey1 KeyCode")
    End If
    RegistryData.SetValue(cbHidePassword.Tag, RegistryData.FromBool(cbHidePassword.Checked))
    RegistryData.SetValue(cbRecentFileList.Tag, RegistryData.FromBool(cbRecentFileList.Checked))
    RegistryData.SetValue(cbCheckUpdate.Tag, RegistryData.FromBool(cbCheckUpdate.Checked))
    ' Set here, not on btOK: Mono closes the dialog for a button's DialogResult before its Click
    ' handler runs, so OnClosing would register the hotkey before it is stored.
    Me.DialogResult = DialogResult.OK
  End Sub

  Private Sub cbMinimizeToSysTray_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbMinimizeToSysTray.CheckedChanged
    cbPromptForPassword.Enabled = cbMinimizeToSysTray.Checked
  End Sub

  Private Sub tvOptions_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvOptions.AfterSelect
    ' Exactly one group box is made visible, and the choice depends only on the node's position in
    ' the tree.
    If tvOptions.Nodes(0).IsSelected Then
      gbGeneral.Visible = True
      gbHotkey.Visible = False
      gbPrivacy.Visible = False
      gbUpdate.Visible = False
    ElseIf tvOptions.Nodes(0).Nodes(0).IsSelected Then
      gbGeneral.Visible = False
      gbHotkey.Visible = True
      gbPrivacy.Visible = False
      gbUpdate.Visible = False
    ElseIf tvOptions.Nodes(0).Nodes(1).IsSelected Then
      gbGeneral.Visible = False
      gbHotkey.Visible = False
      gbPrivacy.Visible = True
      gbUpdate.Visible = False
    ElseIf tvOptions.Nodes(0).Nodes(2).IsSelected Then
      gbGeneral.Visible = False
      gbHotkey.Visible = False
      gbPrivacy.Visible = False
      gbUpdate.Visible = True
    End If
  End Sub

  ''' <summary>
  ''' The fields are updated even for rejected keys. In that case ShowHotKey blanks the text, and
  ''' btOK_Click then deletes the stored values instead of saving these.
  ''' </summary>
  Private Sub tbHotKey1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbHotKey1.KeyDown
    ShowHotKey(e.Modifiers, e.KeyCode, tbHotKey1)
    kHotKey1Modifiers = e.Modifiers
    kHotKey1Keys = e.KeyCode
    e.Handled = True
  End Sub

  ''' <summary>
  ''' Modifiers are always listed as CTRL, SHIFT, ALT. Ctrl with D7 gives "CTRL + 7", and Alt with
  ''' F3 gives "ALT + F3". Whatever tb is passed, the result is written to tbHotKey1.
  ''' </summary>
  Private Sub ShowHotKey(ByVal kModifiers As Keys, ByVal kKeys As Keys, ByRef tb As System.Windows.Forms.TextBox)
    Dim sHotKey As String = ""
    If (kModifiers And Keys.Control) <> 0 Then sHotKey &= "CTRL + "
    If (kModifiers And Keys.Shift) <> 0 Then sHotKey &= "SHIFT + "
    If (kModifiers And Keys.Alt) <> 0 Then sHotKey &= "ALT + "
    'remove 'D' printed by ToString() for KeyValues 48 through 57 ('0'..'9')
    If ((kKeys >= Keys.D0) And (kKeys <= Keys.D9)) Then
      sHotKey &= kKeys.ToString.Remove(0, 1)
    Else
      sHotKey &= kKeys.ToString
    End If
    'accept only letters, digits and function keys
    If ((kKeys >= Keys.A) And (kKeys <= Keys.Z)) Or ((kKeys >= Keys.D0) And (kKeys <= Keys.D9)) Or ((kKeys >= Keys.F1) And (kKeys <= Keys.F24)) Then
      tbHotKey1.Text = sHotKey
    Else
      tbHotKey1.Text = ""
    End If
  End Sub

  ''' <summary>
  ''' KeyDown has already set the text, so the typed character is suppressed to keep it from being
  ''' inserted.
  ''' </summary>
  Private Sub tbHotKey1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbHotKey1.KeyPress
    e.Handled = True
  End Sub

  Private Sub cbEnableHotkey_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbEnableHotkey.CheckedChanged
    tbHotKey1.Enabled = cbEnableHotkey.Checked
  End Sub

  ''' <summary>
  ''' Focusing the enabled box lets the user press the combination right away; this also runs during
  ''' Load through cbEnableHotkey_CheckedChanged.
  ''' </summary>
  Private Sub tbHotKey1_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbHotKey1.EnabledChanged
    If tbHotKey1.Enabled Then tbHotKey1.Focus()
  End Sub

  ''' <summary>
  ''' The button is disabled after clearing because the list is then empty.
  ''' </summary>
  Private Sub btRecentFileListClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRecentFileListClear.Click
    'clear recent file list
    rfl.Clear()
    CType(Me.Owner, FormMain).cbmRecentFiles_Refresh()
    'disable button
    btRecentFileListClear.Enabled = False
  End Sub

  ''' <summary>
  ''' The registry is read instead of the checkbox, so closing without OK re-registers the
  ''' previously saved hotkey. On OK, the new values are already stored before this runs.
  ''' </summary>
  Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
    If CBool(RegistryData.GetValue(cbEnableHotkey.Tag, False)) Then
      CType(Me.Owner, FormMain).hKeyRestore.Register(CInt(RegistryData.GetValue("HotKey1 Modifier", 0)), CInt(RegistryData.GetValue("HotKey1 KeyCode", 0)))
    End If
  End Sub


End Class
