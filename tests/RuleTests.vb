''' <summary>
''' The rules the jobs rest on: edge codes, collision, hit testing, movement, lifetime and loading.
''' </summary>
Public Class RuleTests
	<Fact>
	Public Sub EdgeCodesCornersFirstAndTopCornersOnlyAboveTheWindow()
		Using f = ShownForm()
			Dim gw = Inner(f)
			' Codes run clockwise from 1 on the right of the 160 x 120 window: 2 bottom-right, 3
			' bottom, 4 bottom-left, 5 left, 6 top-left, 7 top, 8 top-right, while a sprite
			' touching no edge keeps 0.
			Dim want As New Dictionary(Of _Sprite, Integer) From {
				{Square(152, 50, 8), 1}, {Square(152, 112, 8), 2}, {Square(50, 112, 8), 3}, {Square(0, 112, 8), 4},
				{Square(0, 50, 8), 5}, {Square(0, -1, 8), 6}, {Square(50, 0, 8), 7}, {Square(152, -1, 8), 8},
				{Square(0, 0, 8), 5}, {Square(50, 50, 8), 0}}
			Dim got As New Dictionary(Of _Sprite, Integer)
			For Each s In want.Keys
				gw.SpriteAdd(s)
				got(s) = 0
			Next
			' The sprite at 0, 0 touches the top and the left yet reads 5, since the top corners 6
			' and 8 come only at y -1, above the window.
			AddHandler gw.SpriteCollisionEdge, Sub(s, edge) got(s) = edge
			gw.Tick()
			Assert.Equal(want, got)
		End Using
	End Sub

	<Fact>
	Public Sub CollisionGivesTheOverlapCentreAndSkipsInactiveOrApartSprites()
		Using f = ShownForm()
			Dim gw = Inner(f)
			Dim a = New _Sprite(Sheet(5, 4, 1, Color.Red), 1, 5, 4, 1) With {.X = 10, .Y = 20}
			Dim b = New _Sprite(Sheet(10, 9, 1, Color.Red), 1, 10, 9, 1) With {.X = 5, .Y = 15}
			Dim idle = Square(10, 20, 4), apart = Square(100, 80, 4)
			idle.IsActive = False
			For Each s In {a, b, idle, apart}
				gw.SpriteAdd(s)
			Next
			Dim got As New List(Of String)
			AddHandler gw.SpriteCollision, Sub(s1, s2, x, y) got.Add($"{gw.SpriteIndex(s1)}-{gw.SpriteIndex(s2)} at {x},{y}")
			gw.Tick()
			' a covers 10 to 15 across and 20 to 24 down, inside b, so the overlap centre of 12.5,
			' 22 is reported as 12, 22; idle overlaps a but is inactive.
			Assert.Equal({"0-1 at 12,22", "1-0 at 12,22"}, got)
		End Using
	End Sub

	<Fact>
	Public Sub PointsOnTheBorderMissAndInsideHit()
		Dim s = New _Sprite(Sheet(20, 20, 1, Color.Red), 1, 20, 20, 1) With {.X = 10, .Y = 10}
		' The sprite spans 10 to 30; points on either border miss, while 11 and 29 hit.
		Assert.False(s.IntersectsPoint(10, 15))
		Assert.True(s.IntersectsPoint(11, 11))
		Assert.True(s.IntersectsPoint(29, 29))
		Assert.False(s.IntersectsPoint(30, 15))
		Assert.False(s.IntersectsPoint(15, 30))
	End Sub

	<Fact>
	Public Sub MovementRoundsToWholePixelsWithYDownward()
		Dim s = Square(50, 50, 4)
		s.Velocity = 10
		s.Direction = 135
		s.Animate()
		' The step is 10 times cos 135, about -7.07, and 10 times sin 135, about 7.07, so X
		' becomes 43 and Y becomes 57, and positive angles point downward on screen.
		Assert.Equal(43, s.X)
		Assert.Equal(57, s.Y)
	End Sub

	<Fact>
	Public Sub LifetimeOfZeroOrLessNeitherReactivatesNorCountsDown()
		Dim s = Square(0, 0, 4)
		' With the counter left as constructed, Animate does not deactivate the sprite, and
		' setting 0 later does not reactivate it.
		s.Animate()
		Assert.True(s.IsActive)
		s.IsActive = False
		s.LifeTimeCounter = 0
		Assert.False(s.IsActive)
	End Sub

	<Fact>
	Public Sub AFrameSizeUnderOneThrows()
		For Each size In {New Size(0, 4), New Size(4, 0)}
			Dim e = Assert.Throws(Of Exception)(Function() New _Sprite(Sheet(4, 4, 1, Color.Red), 1, size.Width, size.Height, 1))
			Assert.Equal("_Sprite.Load: Invalid frame size.", e.Message)
		Next
	End Sub
End Class
