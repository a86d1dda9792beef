' Keeps a list of file paths, most recent last, capped at iSize. The list is loaded from and saved
' to numbered "Recent File n" registry values through RegistryData.
Imports System.Collections
Imports System.Windows.Forms
Imports System.IO

Public Class RecentFileList

	' Variables
	Private alFiles As ArrayList
	Private iSize As Integer

	' Constructor
	Public Sub New(ByVal iSize As Integer)
		Dim objFile As Object
		Me.iSize = iSize
		Me.alFiles = New ArrayList
		' Loading stops at the first missing number, so entries after a gap are not read.
		For i As Integer = 1 To iSize
			objFile = RegistryData.GetValue("Recent File " & i, Nothing)
			If objFile Is Nothing Then
				Exit For
			End If
			Me.Add(objFile)
		Next
	End Sub

	' Save
	Public Sub Save()
		Dim iMaxIndex As Integer = 0
		Dim iIndex As Integer
		' Finds the highest stored number, taken from the suffix after the 12-character prefix,
		' with non-numeric suffixes skipped. This lets stale values beyond the new count be
		' deleted: with 5 stored and 3 kept, values 1 to 3 are rewritten and 4 and 5 are removed.
		For Each strName As String In RegistryData.GetValueNames
			If strName.IndexOf("Recent File ") = 0 Then
				Try
					iIndex = CInt(strName.Substring(12))
					iMaxIndex = Math.Max(iMaxIndex, iIndex)
				Catch ex As Exception
				End Try
			End If
		Next
		Trim()
		For i As Integer = 1 To Me.alFiles.Count
			RegistryData.SetValue("Recent File " & i, Me.alFiles.Item(i - 1))
		Next
		For i As Integer = Me.alFiles.Count + 1 To iMaxIndex
			RegistryData.DeleteValue("Recent File " & i)
		Next
	End Sub

	' Add
	Public Sub Add(ByVal strFile As String)
		' A path that is already listed is moved to the end rather than added twice.
		If Me.alFiles.Contains(strFile) Then
			Me.alFiles.Remove(strFile)
		End If
		Me.alFiles.Add(strFile)
	End Sub

	' Remove
	Public Sub Remove(ByVal strFile As String)
		Me.alFiles.Remove(strFile)
	End Sub

	' Clear
	Public Sub Clear()
		Me.alFiles.Clear()
	End Sub

	' Return list
	Public Function [GetList]() As ArrayList
		' Returns the live list, oldest first, after dropping the oldest entries beyond iSize.
		Trim()
		Return Me.alFiles
	End Function

	' Check that file still exists
	Public Function CheckFile(ByVal strFile As String, ByVal blnDelete As Boolean) As Boolean
		If Not System.IO.File.Exists(strFile) Then
			If blnDelete Then
				Me.alFiles.Remove(strFile)
			End If
			Return False
		Else
			Return True
		End If
	End Function

	' Trim list
	Private Sub Trim()
		Dim iRemove As Integer = Me.alFiles.Count - Me.iSize
		If iRemove > 0 Then
			Me.alFiles.RemoveRange(0, iRemove)
		End If
	End Sub
End Class
