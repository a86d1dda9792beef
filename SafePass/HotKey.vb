' Registers one system-wide hot key for the program and raises HotKeyPressed when that key is
' pressed. The constructor creates a hidden zero-size window whose handle receives WM_HOTKEY.
' Register first releases any earlier key, then adds a global atom built from the product name and
' the key, and uses that atom as the hot key id. WndProc compares the id in wParam with the stored
' atom, and Unregister frees both the key and the atom.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

Public Class HotKey
	Inherits NativeWindow

#Region " Declarations "

	<DllImport("user32", EntryPoint:="RegisterHotKey", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function RegisterHotkey(ByVal hwnd As IntPtr, ByVal Id As Integer, _
				<MarshalAs(UnmanagedType.U4)> ByVal fsModifiers As Integer, <MarshalAs(UnmanagedType.U4)> ByVal vkey As Integer) As Boolean
	End Function

	<DllImport("user32", EntryPoint:="UnregisterHotKey", ExactSpelling:=True, SetLastError:=True)> _
	Private Shared Function UnregisterHotkey(ByVal hwnd As IntPtr, ByVal Id As Integer) As Boolean
	End Function

	Public Declare Function GlobalAddAtom Lib "kernel32" Alias "GlobalAddAtomA" (ByVal lpString As String) As Integer

	Public Declare Function GlobalDeleteAtom Lib "kernel32" (ByVal nAtom As Integer) As Integer

	Public Declare Function GlobalGetAtomName Lib "kernel32" Alias "GlobalGetAtomNameA" (ByVal nAtom As Integer, _
				ByVal lpBuffer As String, ByVal nSize As Integer) As Integer

	' Hot key pressed message
	Private Const WM_HOTKEY As Integer = &H312

	Private Const WS_MINIMIZE As Integer = &H20000000
	Private Const WS_EX_NOACTIVATE As Integer = &H8000000

	' Modifier keys
	Private iAtom As Integer = 0
	''' <summary>
	''' Modifiers and key from the last successful registration, passed along with HotKeyPressed; a
	''' failed Register leaves them unchanged.
	''' </summary>
	Public iModifiers As Integer = 0
	Public iKey As Integer = 0
	Enum HotkeyModifierFlags
		MOD_ALT = &H1
		MOD_CONTROL = &H2
		MOD_SHIFT = &H4
		MOD_WIN = &H8
	End Enum

#End Region

	' Hot key pressed event
	Public Event HotKeyPressed(ByVal iModifiers As Integer, ByVal iKey As Integer)

	' Constructor
	Public Sub New(Optional ByVal iM As Integer = 0, Optional ByVal iK As Integer = 0)
		MyBase.New()
		Dim cp As New CreateParams
		' Fill in the CreateParams details.
		cp.Caption = ""
		cp.ClassName = "STATIC"
		cp.X = 0
		cp.Y = 0
		cp.Height = 0
		cp.Width = 0
		cp.Style = WS_MINIMIZE
		cp.ExStyle = WS_EX_NOACTIVATE
		' Create the actual window
		Me.CreateHandle(cp)
		' If both values are zero, the window is created but no key is registered until Register
		' is called.
		If iM <> 0 Or iK <> 0 Then
			Register(iM, iK)
		End If
	End Sub

	' Register hot key
	Public Function Register(ByVal iModifiers As Integer, ByVal iKey As Integer) As Boolean
		' Calling Unregister first makes each Register replace the previous key instead of adding
		' a second one.
		Unregister()
		Dim strName As String = Application.ProductName & "-" & iModifiers.ToString & "-" & iKey.ToString
		Me.iAtom = GlobalAddAtom(strName)
		If RegisterHotkey(MyBase.Handle, Me.iAtom, GetApiModifier(iModifiers), iKey) Then
			Me.iModifiers = iModifiers
			Me.iKey = iKey
			Return True
		Else
			' Nothing is registered: the atom goes at once, as Unregister would not delete it.
			GlobalDeleteAtom(Me.iAtom)
			Me.iAtom = 0
			Return False
		End If
	End Function

	' Convert to API defined modifiers
	Private Function GetApiModifier(ByVal iMod As Integer) As Integer
		GetApiModifier = 0
		' Modifiers arrive in the Windows Forms Keys layout, where Shift, Control and Alt are bits
		' 16 to 18. For example, Control Or Shift is &H30000, which shifts down to 3 and maps to
		' MOD_SHIFT Or MOD_CONTROL = 6.
		iMod >>= 16
		If (iMod And 1) Then GetApiModifier = GetApiModifier Or HotkeyModifierFlags.MOD_SHIFT  ' SHIFT
		If (iMod And 2) Then GetApiModifier = GetApiModifier Or HotkeyModifierFlags.MOD_CONTROL  ' CTRL
		If (iMod And 4) Then GetApiModifier = GetApiModifier Or HotkeyModifierFlags.MOD_ALT  ' Alt
	End Function

	' Unregister hot key
	Public Sub Unregister()
		If Me.iAtom Then
			' If the system refuses to unregister, the atom is kept, so a later call tries again
			' with the same id.
			If UnregisterHotkey(MyBase.Handle, Me.iAtom) Then
				GlobalDeleteAtom(Me.iAtom)
				Me.iAtom = 0
			End If
		End If
	End Sub

	' Windows message
	<PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
	   Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
		Select Case m.Msg
			Case WM_HOTKEY
				If Me.iAtom = m.WParam.ToInt32 Then
					RaiseEvent HotKeyPressed(Me.iModifiers, Me.iKey)
				End If
		End Select
		MyBase.WndProc(m)
	End Sub
End Class
