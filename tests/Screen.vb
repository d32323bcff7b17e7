<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: a shown form, solid sprite sheets, a click, and pixels read back from the screen.
''' </summary>
Module Screen
	Function ShownForm() As Form
		Dim f As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0), .ClientSize = New Size(200, 160)}
		f.Show()
		Application.DoEvents()
		Return f
	End Function

	''' <summary>
	''' A GameWindow on the shown form, painted once, so later paints come only from Tick.
	''' </summary>
	Function Window(ByVal f As Form) As GameWindow
		Dim w As New GameWindow(f, 0, 0, 160, 120)
		Application.DoEvents()
		Return w
	End Function

	''' <summary>
	''' A _GameWindow put on the form the way a game does it: sized, added, then getDrawInit.
	''' </summary>
	Function Inner(ByVal f As Form) As _GameWindow
		Dim gw As New _GameWindow With {.Bounds = New Rectangle(0, 0, 160, 120)}
		f.Controls.Add(gw)
		gw.getDrawInit()
		Application.DoEvents()
		Return gw
	End Function

	''' <summary>
	''' Solid frames of w x h, perRow to a row, one colour a frame.
	''' </summary>
	Function Sheet(ByVal w As Integer, ByVal h As Integer, ByVal perRow As Integer, ByVal ParamArray colours() As Color) As Bitmap
		Dim b As New Bitmap(w * perRow, h * ((colours.Length + perRow - 1) \ perRow))
		Using g = Graphics.FromImage(b)
			For i = 0 To colours.Length - 1
				g.FillRectangle(New SolidBrush(colours(i)), (i Mod perRow) * w, (i \ perRow) * h, w, h)
			Next
		End Using
		Return b
	End Function

	Function Square(ByVal x As Integer, ByVal y As Integer, ByVal size As Integer) As _Sprite
		Return New _Sprite(Sheet(size, size, 1, Color.Red), 1, size, size, 1) With {.X = x, .Y = y}
	End Function

	Sub AssertPixel(ByVal want As Color, ByVal c As Control, ByVal x As Integer, ByVal y As Integer)
		Application.DoEvents()
		Dim p = c.PointToScreen(New Point(x, y))
		Using shot As New Bitmap(1, 1), g = Graphics.FromImage(shot)
			g.CopyFromScreen(p.X, p.Y, 0, 0, New Size(1, 1))
			Assert.Equal(want.ToArgb, shot.GetPixel(0, 0).ToArgb)
		End Using
	End Sub

	Sub Click(ByVal c As Control, ByVal x As Integer, ByVal y As Integer)
		GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
	End Sub
End Module
