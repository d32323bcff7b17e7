''' <summary>
''' One test for each job in jobs.md, through GameWindow and Sprite as a game uses them.
''' </summary>
Public Class JobTests
	<Fact>
	Public Sub J1_WindowIsPlacedSizedAndClearedToBlack()
		' The shown form starts with no controls, so Controls(0) is the control that GameWindow
		' added.
		Using f = ShownForm()
			Dim w As New GameWindow(f, 10, 20, 160, 120)
			Application.DoEvents()
			Dim c = f.Controls(0)
			Assert.IsType(Of _GameWindow)(c)
			Assert.Equal(New Rectangle(10, 20, 160, 120), c.Bounds)
			Assert.Equal(160, w.Width)
			Assert.Equal(120, w.Height)
			Assert.Equal(1.2, w.DLLVersion)
			w.Tick()
			' Nothing has been drawn yet, so the first Tick clears the whole 160 x 120 area to
			' black, and 80, 60 is its centre.
			AssertPixel(Color.Black, c, 80, 60)
			w.Dispose()
			' Disposing the GameWindow also disposes the control it put on the form.
			Assert.True(c.IsDisposed)
		End Using
	End Sub

	<Fact>
	Public Sub J2_SheetIsCutLeftToRightRowByRow()
		Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "sheet-j2.png")
		' This is an 8 x 12 sheet, with red and lime in the top row and blue alone at the left of
		' the second row.
		Sheet(4, 6, 2, Color.Red, Color.Lime, Color.Blue).Save(file)
		Using f = ShownForm()
			Dim w = Window(f)
			Dim s As New Sprite.Sprite(file, 3, 4, 6, 2) With {.X = 20, .Y = 20}
			Assert.Equal(4, s.Width)
			Assert.Equal(6, s.Height)
			w.SpriteAdd(s.Value)
			For Each frame In {0, 1, 2}
				s.CurrentFrame = frame
				w.Tick()
				' The point 22, 23 lies inside the 4 x 6 frame drawn at 20, 20, and frame 2 shows
				' blue, so cutting moves to the second row after two frames.
				AssertPixel({Color.Red, Color.Lime, Color.Blue}(frame), f.Controls(0), 22, 23)
			Next
		End Using
	End Sub

	<Fact>
	Public Sub J3_BackgroundIsStretchedSkipsTheTransparentColourAndIsDisposed()
		Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "back-j3.png")
		Sheet(16, 16, 1, Color.Blue).Save(file)
		' This is a 16 x 8 image, lime on the left half and magenta on the right.
		Dim top = Sheet(8, 8, 2, Color.Lime, Color.Magenta)
		Using f = ShownForm()
			Dim w = Window(f)
			w.SetTransparentColor1(Color.Magenta)
			w.DrawBackgroundImage(file)
			w.DrawBackgroundImage(top)
			w.Tick()
			' Both backgrounds are stretched to 160 x 120: x 20 falls in the lime half, while at x
			' 140 the magenta is skipped and the blue image beneath shows.
			AssertPixel(Color.Lime, f.Controls(0), 20, 60)
			AssertPixel(Color.Blue, f.Controls(0), 140, 60)
			' Width on a disposed Bitmap throws, so DrawBackgroundImage disposed the bitmap it was
			' given.
			Assert.Throws(Of ArgumentException)(Function() top.Width)
		End Using
	End Sub

	<Fact>
	Public Sub J4_SpritesAddedAfterTheColourIsSetSkipIt()
		Using f = ShownForm()
			Dim w = Window(f)
			w.DrawBackgroundImage(Sheet(16, 16, 1, Color.Blue))
			' Each sheet is one 8 x 8 frame, red in the left four columns and magenta in the right
			' four.
			Dim before As New _Sprite(Sheet(4, 8, 2, Color.Red, Color.Magenta), 1, 8, 8, 1) With {.X = 60, .Y = 20}
			w.SpriteAdd(before)
			w.SetTransparentColor1(Color.Magenta)
			Dim after As New _Sprite(Sheet(4, 8, 2, Color.Red, Color.Magenta), 1, 8, 8, 1) With {.X = 20, .Y = 20}
			w.SpriteAdd(after)
			w.Tick()
			' The sprite added after the colour was set shows red at 21 and the blue background at
			' 26, while the one added before still draws magenta at 66.
			AssertPixel(Color.Red, f.Controls(0), 21, 24)
			AssertPixel(Color.Blue, f.Controls(0), 26, 24)
			AssertPixel(Color.Magenta, f.Controls(0), 66, 24)
		End Using
	End Sub

	<Fact>
	Public Sub J5_SpriteList()
		Using f = ShownForm()
			Dim w = Window(f)
			Dim a = Square(0, 0, 4), b = Square(0, 0, 4)
			w.SpriteAdd(a)
			w.SpriteAdd(b)
			Assert.Equal(2, w.SpritesCount)
			Assert.Same(b, w.GetSprite(1))
			Assert.Equal(1, w.SpriteIndex(b))
			' A distinct sprite with the same position and size is not found, so lookup is by
			' instance.
			Assert.Equal(-1, w.SpriteIndex(Square(0, 0, 4)))
		End Using
	End Sub

	<Fact>
	Public Sub J6_TickMovesActiveSpritesAndLeavesNoTrail()
		Using f = ShownForm()
			Dim w = Window(f)
			Dim s = Square(20, 20, 8), idle = Square(100, 80, 8)
			s.Velocity = 20
			idle.Velocity = 20
			idle.IsActive = False
			w.SpriteAdd(s)
			w.SpriteAdd(idle)
			w.Tick()
			w.Tick()
			w.Tick()
			' After three moves of 20, X is 80, yet the checks expect the sprite drawn at 60 to 67
			' with nothing left at 20, so the screen shows the position from before the last move.
			AssertPixel(Color.Black, f.Controls(0), 24, 24)
			AssertPixel(Color.Red, f.Controls(0), 64, 24)
			AssertPixel(Color.Black, f.Controls(0), 104, 84)
			Assert.Equal(80, s.X)
			Assert.Equal(100, idle.X)
		End Using
	End Sub

	<Fact>
	Public Sub J7_FramesStepAndWrapBothWays()
		Using f = ShownForm()
			Dim w = Window(f)
			Dim s As New Sprite.Sprite(Sheet(4, 4, 3, Color.Red, Color.Lime, Color.Blue), 3, 4, 4, 3) With {.FrameSpeed = 2}
			w.SpriteAdd(s.Value)
			' From frame 0, a FrameSpeed of 2 gives 2, then 4, which wraps to 1 among three
			' frames; reversed, 1 minus 2 wraps back to 2.
			w.Tick()
			Assert.Equal(2, s.CurrentFrame)
			w.Tick()
			Assert.Equal(1, s.CurrentFrame)
			s.SetFrameDirection(False)
			w.Tick()
			Assert.Equal(2, s.CurrentFrame)
		End Using
	End Sub

	<Fact>
	Public Sub J8_LifetimeDeactivatesAtZeroAndAPositiveValueReactivates()
		Using f = ShownForm()
			Dim w = Window(f)
			Dim s = Square(20, 20, 4)
			s.LifeTimeCounter = 2
			w.SpriteAdd(s)
			w.Tick()
			Assert.True(s.IsActive)
			' The counter drops by one each Tick, so a count of 2 lasts one Tick and the sprite
			' goes inactive on the second.
			w.Tick()
			Assert.False(s.IsActive)
			s.LifeTimeCounter = 1
			Assert.True(s.IsActive)
		End Using
	End Sub

	<Fact>
	Public Sub J9_EdgeEventNamesTheSpriteAndTheEdge()
		Using f = ShownForm()
			Dim w = Window(f)
			' The 8 x 8 sprite at x 152 ends at 160, the right side of the 160-wide window, which
			' reports edge code 1.
			Dim s As New Sprite.Sprite(Sheet(8, 8, 1, Color.Red), 1, 8, 8, 1) With {.X = 152, .Y = 50}
			w.SpriteAdd(s.Value)
			Dim sender As Object() = Nothing, sprite As _Sprite = Nothing, edge = 0
			AddHandler w.CollisionEdge, Sub(o, e)
				' The sender is an array holding the GameWindow and the event's name.
				sender = CType(o, Object())
				sprite = w.Sprite1
				edge = w.Edge
			End Sub
			w.Tick()
			Assert.Same(w, sender(0))
			Assert.Equal("CollisionEdge", sender(1))
			Assert.Same(s.Value, sprite)
			Assert.Equal(1, edge)
		End Using
	End Sub

	<Fact>
	Public Sub J10_CollisionNamesBothSprites()
		Using f = ShownForm()
			Dim w = Window(f)
			Dim a = Square(20, 20, 8), b = Square(24, 24, 8)
			w.SpriteAdd(a)
			w.SpriteAdd(b)
			Dim pairs As New List(Of _Sprite())
			' One overlapping pair raises Collision twice in a single Tick, once in each order.
			AddHandler w.Collision, Sub(o, e) pairs.Add({w.Sprite1, w.Sprite2})
			w.Tick()
			Assert.Equal(2, pairs.Count)
			Assert.Equal({a, b}, pairs(0))
			Assert.Equal({b, a}, pairs(1))
		End Using
	End Sub

	<Fact>
	Public Sub J11_ClickRaisesOnceForEachActiveSpriteUnderItElseNoCollisionOnce()
		Using f = ShownForm()
			Dim w = Window(f)
			' a spans 20 to 30 and b 25 to 35; idle lies under the click too but is inactive.
			Dim a = Square(20, 20, 10), b = Square(25, 25, 10), idle = Square(20, 20, 10)
			idle.IsActive = False
			w.SpriteAdd(a)
			w.SpriteAdd(idle)
			w.SpriteAdd(b)
			Dim hits As New List(Of _Sprite), misses = 0
			AddHandler w.CollisionMouse, Sub(o, e) hits.Add(w.Sprite1)
			AddHandler w.NoCollisionMouse, Sub(o, e) misses += 1
			Click(f.Controls(0), 27, 28)
			Assert.Equal({a, b}, hits)
			Assert.Equal(0, misses)
			Assert.Equal(27, w.X)
			Assert.Equal(28, w.Y)
			' The point 20, 22 lies on a's left border, which counts as a miss, so
			' NoCollisionMouse fires once.
			Click(f.Controls(0), 20, 22)
			Assert.Equal(2, hits.Count)
			Assert.Equal(1, misses)
		End Using
	End Sub

	<Fact>
	Public Sub J12_MarkedSpritesAreDeactivatedThenDeletedTheRestKeepOrder()
		Using f = ShownForm()
			Dim w = Window(f)
			Dim s = {Square(0, 0, 4), Square(10, 0, 4), Square(20, 0, 4), Square(30, 0, 4)}
			For Each one In s
				w.SpriteAdd(one)
			Next
			s(1).MarkedForDelete = True
			s(2).MarkedForDelete = True
			' Marking deactivates a sprite at once, but removal waits for DeleteMarkedSprites.
			Assert.False(s(1).IsActive)
			w.DeleteMarkedSprites()
			Assert.Equal(2, w.SpritesCount)
			Assert.Same(s(0), w.GetSprite(0))
			Assert.Same(s(3), w.GetSprite(1))
		End Using
	End Sub

	<Fact>
	Public Sub J13_FrameTimeIsTheMillisecondsBetweenTicks()
		Using f = ShownForm()
			Dim gw = Inner(f)
			gw.Tick()
			Threading.Thread.Sleep(200)
			gw.Tick()
			' TimerGetFrameRate holds the milliseconds between the last two Ticks, and the wide
			' range allows for the sleep running long.
			Assert.InRange(gw.TimerGetFrameRate, 150, 1000)
		End Using
	End Sub

	<Fact>
	Public Sub J14_SpriteOnScreenWhenItOverlapsTheWindow()
		Using f = ShownForm()
			Dim gw = Inner(f)
			gw.SpriteAdd(Square(50, 50, 4))
			gw.SpriteAdd(Square(500, 50, 4))
			Assert.True(gw.SpriteOnScreen(0))
			Assert.False(gw.SpriteOnScreen(1))
		End Using
	End Sub
End Class
