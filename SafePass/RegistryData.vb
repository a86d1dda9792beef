' Shared helpers that read, list, write and delete values under the program's key in
' HKEY_CURRENT_USER. Each call opens the key with CreateSubKey, which creates the key if it is
' missing, and closes it before returning.
Imports Microsoft.Win32
Imports System.Windows.Forms

Public Class RegistryData

#Region " Public shared methods "

	Private Const strKey As String = "Software\Elrara\SafePass"

	' Get value
	Public Shared Function GetValue(ByVal strName As String, Optional ByVal objDefault As Object = Nothing) As Object
		Dim regRoot As RegistryKey = Registry.CurrentUser
		Dim regConf As RegistryKey = regRoot.CreateSubKey(strKey)

		Dim objReturn As Object
		objReturn = regConf.GetValue(strName, objDefault)

		regConf.Close()
		regRoot.Close()

		Return objReturn
	End Function

	' Get value names
	Public Shared Function GetValueNames() As String()
		Dim regRoot As RegistryKey = Registry.CurrentUser
		Dim regConf As RegistryKey = regRoot.CreateSubKey(strKey)

		GetValueNames = regConf.GetValueNames

		regConf.Close()
		regRoot.Close()
	End Function

	' Set value
	Public Shared Sub SetValue(ByVal strName As String, ByVal objValue As Object)
		Dim regRoot As RegistryKey = Registry.CurrentUser
		Dim regConf As RegistryKey = regRoot.CreateSubKey(strKey)

		' Int32 values are stored as numbers and everything else as its string form; a Nothing
		' value fails at GetType.
		If objValue.GetType Is Type.GetType("System.Int32") Then
			regConf.SetValue(strName, CInt(objValue))
		Else : regConf.SetValue(strName, CStr(objValue))
		End If

		regConf.Close()
		regRoot.Close()
	End Sub

	' Delete value
	Public Shared Sub DeleteValue(ByVal strName As String)
		Dim regRoot As RegistryKey = Registry.CurrentUser
		Dim regConf As RegistryKey = regRoot.CreateSubKey(strKey)

		' Passing False means deleting a value that does not exist raises no error.
		regConf.DeleteValue(strName, False)

		regConf.Close()
		regRoot.Close()
	End Sub

	' Convert Boolean to database int
	Public Shared Function FromBool(ByVal blnIn As Boolean) As Integer
		' Maps True to 1 and False to 0 for integer storage.
		If blnIn Then
			Return 1
		Else
			Return 0
		End If
	End Function

#End Region

End Class
