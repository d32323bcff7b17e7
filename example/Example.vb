''' <summary>
''' The example game: animated balls bounce over a background. A click on a ball removes it, and a
''' click beside one is written to the console.
''' </summary>
Public Class Example
	Inherits Form

	Private WithEvents Window As GameWindow
	Private WithEvents Clock As New Timer With {.Interval = 40}

	<STAThread>
	Public Shared Sub Main()
		Application.Run(New Example())
	End Sub

	Public Sub New()
		Text = "Sprite example"
		ClientSize = New Size(320, 240)
		Window = New GameWindow(Me, 0, 0, 320, 240)
		Window.SetTransparentColor1(Color.Magenta)
		Window.DrawBackgroundImage(Background())
		Dim sheet = Balls()
		' X, Y and Direction of each ball.
		For Each start In {New Integer() {20, 20, 35}, New Integer() {270, 30, 145}, New Integer() {40, 190, 325}, New Integer() {260, 180, 215}}
			Dim s As New Sprite.Sprite(sheet, 4, 16, 16, 2) With {.X = start(0), .Y = start(1), .Direction = start(2), .Velocity = 4, .FrameSpeed = 1}
			Window.SpriteAdd(s.Value)
		Next
		Clock.Start()
	End Sub

	' A dark gradient with a grid of lines.
	Private Function Background() As Bitmap
		Dim b As New Bitmap(320, 240)
		Using g = Graphics.FromImage(b), brush As New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(320, 240), Color.Navy, Color.DarkGreen)
			g.FillRectangle(brush, 0, 0, 320, 240)
			For i = 0 To 320 Step 40
				g.DrawLine(Pens.SlateGray, i, 0, i, 240)
				g.DrawLine(Pens.SlateGray, 0, i, 320, i)
			Next
		End Using
		Return b
	End Function

	' Four 16 x 16 frames, two to a row: a ball that grows and shrinks on the transparent magenta.
	Private Function Balls() As Bitmap
		Dim b As New Bitmap(32, 32)
		Using g = Graphics.FromImage(b)
			g.Clear(Color.Magenta)
			For i = 0 To 3
				Dim inset = {4, 2, 0, 2}(i)
				g.FillEllipse(Brushes.Gold, (i Mod 2) * 16 + inset, (i \ 2) * 16 + inset, 16 - 2 * inset, 16 - 2 * inset)
			Next
		End Using
		Return b
	End Function

	Private Sub Clock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Clock.Tick
		Window.Tick()
		Window.DeleteMarkedSprites()
	End Sub

	' The event repeats each Tick while the edge is touched, so a ball turns only while it heads out.
	Private Sub Window_CollisionEdge(ByVal sender As Object, ByVal e As EventArgs) Handles Window.CollisionEdge
		Dim s = Window.Sprite1, edge = Window.Edge
		Dim dx = Math.Cos(s.Direction * Math.PI / 180), dy = Math.Sin(s.Direction * Math.PI / 180)
		If (edge <= 2 OrElse edge = 8) AndAlso dx > 0 OrElse edge >= 4 AndAlso edge <= 6 AndAlso dx < 0 Then dx = -dx
		If edge >= 2 AndAlso edge <= 4 AndAlso dy > 0 OrElse edge >= 6 AndAlso dy < 0 Then dy = -dy
		s.Direction = CInt(Math.Atan2(dy, dx) * 180 / Math.PI)
	End Sub

	Private Sub Window_Collision(ByVal sender As Object, ByVal e As EventArgs) Handles Window.Collision
		Reverse(Window.Sprite1, Window.Sprite2)
		Reverse(Window.Sprite2, Window.Sprite1)
	End Sub

	' A pair is reported from both sides, so a ball reverses only while it heads toward the other.
	Private Sub Reverse(ByVal s As _Sprite, ByVal other As _Sprite)
		Dim a = s.Direction * Math.PI / 180
		If Math.Cos(a) * (other.X - s.X) + Math.Sin(a) * (other.Y - s.Y) > 0 Then s.Direction = (s.Direction + 180) Mod 360
	End Sub

	Private Sub Window_CollisionMouse(ByVal sender As Object, ByVal e As EventArgs) Handles Window.CollisionMouse
		Window.Sprite1.MarkedForDelete = True
	End Sub

	Private Sub Window_NoCollisionMouse(ByVal sender As Object, ByVal e As EventArgs) Handles Window.NoCollisionMouse
		Console.WriteLine("No sprite at {0}, {1}", Window.X, Window.Y)
	End Sub
End Class
