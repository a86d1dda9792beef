' Cuts a single PNG strip embedded in the assembly into square icons, one for each name in
' arrImage. The name and bitmap pairs are stored in a DataTable, and Icon searches that table by
' name.
Imports System.Reflection
Imports System.Math

Public Class Images

	' Image list
	Private dtImage As DataTable

	' Defined bitmaps
	Private arrImage() As String = {"New", _
	  "Open", _
	  "Save", _
	  "Cut", _
	  "Copy", _
	  "Paste", _
	  "Delete", _
	  "Properties", _
	  "Undo", _
	  "Redo", _
	  "Preview", _
	  "Print", _
	  "Search", _
	  "ReSearch", _
	  "Help", _
	  "ZoomIn", _
	  "ZoomOut", _
	  "Back", _
	  "Forward", _
	  "Favorites", _
	  "AddToFavorites", _
	  "Stop", _
	  "Refresh", _
	  "Home", _
	  "Edit", _
	  "Tools", _
	  "Tiles", _
	  "Icons", _
	  "List", _
	  "Details", _
	  "Pane", _
	  "Culture", _
	  "Languages", _
	  "History", _
	  "Mail", _
	  "Parent", _
	  "FolderProperties", _
	  "Empty"}

	' Constructor
	Public Sub New()
		MyBase.New()
		Fill()
	End Sub

	' Fill image list
	Private Sub Fill()
		Dim sImage As IO.Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("SafePass.Icons.png")
		Dim bmpImage As New Bitmap(sImage)
		Dim intBitmaps As Integer = bmpImage.Width / bmpImage.Height
		' Each tile is as wide as the strip is high, and tiles follow the order of the names. With
		' a 16-pixel-high strip, entry i starts at X = 16 × i, so the strip must hold at least as
		' many tiles as there are names.
		Dim rcEntry As New Rectangle(0, 0, bmpImage.Height, bmpImage.Height)
		Me.dtImage = New DataTable
		dtImage.Columns.Add(New DataColumn("Icon", Type.GetType("System.String")))
		dtImage.Columns.Add(New DataColumn("Bitmap", Type.GetType("System.Object")))
		For i As Integer = 0 To arrImage.GetUpperBound(0)
			Dim rowImage As DataRow = dtImage.NewRow
			rowImage(0) = arrImage(i)
			rowImage(1) = bmpImage.Clone(rcEntry, bmpImage.PixelFormat)
			rcEntry.X += bmpImage.Height
			dtImage.Rows.Add(rowImage)
		Next
		' The clones stand alone: the strip and its stream are let go of.
		bmpImage.Dispose()
		sImage.Close()
	End Sub

	' Return icon
	Public Function Icon(ByVal strIcon As String) As Bitmap
		' Quotes are doubled so that a name containing an apostrophe still forms a valid Select
		' filter; a name that is not found returns Nothing.
		Dim rowFound() As DataRow = dtImage.Select("Icon = '" & Replace(strIcon, "'", "''") & "'")
		If rowFound.GetUpperBound(0) > -1 Then
			Return rowFound(0)("Bitmap")
		Else
			Return Nothing
		End If
	End Function
End Class
