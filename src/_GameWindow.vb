' Keeps an ordered list of sprites and draws them on this control through an off-screen bitmap,
' raising events for sprite overlaps, window-edge contacts and mouse clicks. getDrawInit must run
' once, after sizing, to create the background, the double buffer and the screen Graphics that all
' drawing uses. Each Tick draws, checks and moves every active sprite, copies the buffer to the
' screen, then repaints background over each sprite's last drawn rectangle. The transparency
' colour is copied into sprites as they are added.
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Public Class _GameWindow
	Inherits System.Windows.Forms.Control
	Private m_sprSprites As New ArrayList
	Private imaTransparency As New ImageAttributes
	Private m_iBoundsWidth As Integer
	Private m_iBoundsHeight As Integer
	Private m_bmDoubleBuffer As Bitmap
	Private m_bmBackground As Bitmap
	Private m_gFrontBuffer As Graphics
	Private m_gDoubleBuffer As Graphics
	Private m_brsBackground As Brush = New SolidBrush(Color.Black)
	Private m_btTransRed As Byte
	Private m_btTransGreen As Byte
	Private m_btTransBlue As Byte
	Private m_iLastFrameTime As Integer
	Private m_lTimeLastFlipBackBuffer As Long

	'Events
	Public Event SpriteCollision(ByVal sprSprite1 As _Sprite, ByVal sprSprite2 As _Sprite, ByVal iX As Integer, ByVal iY As Integer)
	Public Event SpriteCollisionEdge(ByVal sprSprite As _Sprite, ByVal iEdge As Integer)
	Public Event SpriteCollisionMouse(ByVal sprSprite As _Sprite, ByVal x As Integer, ByVal y As Integer)
	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub Tick()
		DrawOffscreenBuffer()
	End Sub

	Public Function SpriteIndex(ByVal Sprite As _Sprite) As Integer
		Return (m_sprSprites.IndexOf(Sprite))

	End Function

	''' <summary>
	''' Bounds and buffers are fixed at the client size found here, and later resizing does not
	''' change them.
	''' </summary>
	Public Sub getDrawInit()

		m_lTimeLastFlipBackBuffer = Environment.TickCount

		'Get the bounds of this control
		m_iBoundsWidth = Me.ClientSize.Width
		m_iBoundsHeight = Me.ClientSize.Height

		'Create the double buffer and clear it
		m_bmDoubleBuffer = New Bitmap(m_iBoundsWidth, m_iBoundsHeight)

		m_gDoubleBuffer = Graphics.FromImage(m_bmDoubleBuffer)
		m_gDoubleBuffer.FillRectangle(m_brsBackground, 0, 0, m_iBoundsWidth, m_iBoundsHeight)

		m_gFrontBuffer = Me.CreateGraphics

		m_bmBackground = New Bitmap(m_iBoundsWidth, m_iBoundsHeight)
		Using g As Graphics = Graphics.FromImage(m_bmBackground)
			g.FillRectangle(m_brsBackground, 0, 0, m_iBoundsWidth, m_iBoundsHeight)
		End Using
	End Sub

	Public Sub DrawOffscreenBuffer()
		Dim lTimeThisFrame As Long
		Dim EnumSprites As IEnumerator

		lTimeThisFrame = Environment.TickCount
		' This is the difference of two TickCount readings, so readings of 5000 and 4967 store 33.
		' TimerGetFrameRate returns this milliseconds value, not frames per second.
		m_iLastFrameTime = CType((lTimeThisFrame - m_lTimeLastFlipBackBuffer), Integer)
		m_lTimeLastFlipBackBuffer = lTimeThisFrame

		'Draw each sprite
		EnumSprites = m_sprSprites.GetEnumerator
		Do While EnumSprites.MoveNext
			Dim spr As _Sprite

			spr = CType(EnumSprites.Current, _Sprite)

			If spr.IsActive Then
				spr.Display(m_gDoubleBuffer)

				' The last position is recorded after drawing but before Animate moves the sprite,
				' so it is exactly where the erase pass must restore the background.
				spr.m_XLocLast = spr.X
				spr.m_YLocLast = spr.Y

				' Events are raised while m_sprSprites is being enumerated, so a handler that adds
				' or removes sprites makes the next MoveNext throw. Handlers should instead set
				' MarkedForDelete and call DeleteMarkedSprites after Tick.
				CheckBoundaryCollisions(spr)

				' When this sprite is tested, sprites earlier in the list have already moved this
				' tick and later ones have not.
				CheckSpriteCollisions(spr)

				spr.Animate()
			End If
		Loop

		'Paint the double buffer to the front buffer
		m_gFrontBuffer.DrawImage(m_bmDoubleBuffer, 0, 0)

		'Erase all the sprites in the double buffer
		EnumSprites.Reset()
		' The erase pass covers every sprite, inactive ones included, at the position each was
		' last drawn.
		Do While EnumSprites.MoveNext
			Dim spr As _Sprite

			spr = CType(EnumSprites.Current, _Sprite)
			spr.EraseSprite(m_gDoubleBuffer, m_bmBackground)
		Loop
	End Sub

	Public Overloads Sub DrawBackgroundImage(ByVal sFilename As String, ByVal lX As Integer, ByVal lY As Integer)
		DrawBackgroundImage(New Bitmap(sFilename), lX, lY)
	End Sub

	'Draw the passed bitmap onto the whole background bitmap
	Public Overloads Sub DrawBackgroundImage(ByVal bmp As Bitmap, ByVal lX As Integer, ByVal lY As Integer)
		Dim g As Graphics
		Dim rDest As Rectangle

		' The whole bitmap is stretched over the window with the colour key and drawn into both
		' the background used for erasing and the double buffer. The position arguments do not
		' affect placement.
		g = Graphics.FromImage(m_bmBackground)

		rDest = New Rectangle(0, 0, Me.m_iBoundsWidth, Me.m_iBoundsHeight)
		g.DrawImage(bmp, rDest, 0, 0, bmp.Width, bmp.Height, GraphicsUnit.Pixel, imaTransparency)

		g.Dispose()
		g = m_gDoubleBuffer
		rDest = New Rectangle(0, 0, Me.m_iBoundsWidth, Me.m_iBoundsHeight)
		g.DrawImage(bmp, rDest, 0, 0, bmp.Width, bmp.Height, GraphicsUnit.Pixel, imaTransparency)
		' This also releases the bitmap that the filename overload opened.
		bmp.Dispose()

	End Sub

	''' <summary>
	''' SpriteAdd copies these bytes into each sprite, so sprites added before a later call keep the
	''' old key.
	''' </summary>
	Public Sub SetTransparentColor1(ByVal clr As Color)
		imaTransparency.SetColorKey(clr, clr)
		m_btTransRed = clr.R
		m_btTransGreen = clr.G
		m_btTransBlue = clr.B
	End Sub

	Public Function TimerGetFrameRate() As Integer
		Return m_iLastFrameTime
	End Function

	Public Sub SpriteAdd(ByVal sprSprite As _Sprite)
		sprSprite.setDrawSetTransparentColor(m_btTransRed, m_btTransGreen, m_btTransBlue)
		m_sprSprites.Add(sprSprite)
	End Sub

	Public Function GetSprite(ByVal Index As Integer) As _Sprite
		Return CType(m_sprSprites.Item(Index), _Sprite)
	End Function

	Public Function SpritesCount() As Integer
		Return m_sprSprites.Count
	End Function

	Public Sub DeleteMarkedSprites()
		Dim i As Integer
		Dim Sprite As _Sprite

		' Walking from the end means RemoveAt shifts only items already visited: removing index 3
		' leaves indexes 0 to 2 unchanged.
		For i = m_sprSprites.Count - 1 To 0 Step -1
			Sprite = CType(m_sprSprites.Item(i), _Sprite)
			If Sprite.MarkedForDelete Then
				m_sprSprites.RemoveAt(i)
			End If
		Next i
	End Sub

	Private Sub CheckSpriteCollisions(ByVal sprSpriteCheck As _Sprite)
		Dim enumSprites As IEnumerator
		Dim rSect As Rectangle
		Dim rCheck As Rectangle
		Dim r1 As Rectangle

		enumSprites = m_sprSprites.GetEnumerator
		rCheck = New Rectangle(sprSpriteCheck.X, sprSpriteCheck.Y, sprSpriteCheck.Width, _
		sprSpriteCheck.Height)

		Do While enumSprites.MoveNext
			Dim sprSprite As _Sprite

			sprSprite = CType(enumSprites.Current, _Sprite)

			' Every active sprite is tested against every other, so an overlapping pair raises
			' SpriteCollision twice per tick, once with each sprite first.
			If sprSprite IsNot sprSpriteCheck Then
				If sprSprite.IsActive Then
					r1 = New Rectangle(sprSprite.X, sprSprite.Y, sprSprite.Width, sprSprite.Height)
					rSect = Rectangle.Intersect(r1, rCheck)

					If rSect.IsEmpty = False Then
						' The reported point is the intersection's centre rounded by CInt. An
						' intersection at X 10 with width 5 gives 12.5, which rounds to 12.
						RaiseEvent SpriteCollision(sprSpriteCheck, sprSprite, CInt(rSect.X + rSect.Width / 2), CInt(rSect.Y + rSect.Height / 2))
					End If
				End If
			End If
		Loop
	End Sub

	Public Function SpriteOnScreen(ByVal SpriteIndex As Integer) As Boolean
		Dim Sprite As _Sprite
		Dim rBounds As Rectangle
		Dim rSprite As Rectangle
		Dim rSect As Rectangle

		' An index outside the list makes Item throw.
		Sprite = CType(m_sprSprites.Item(SpriteIndex), _Sprite)

		rBounds = New Rectangle(0, 0, m_iBoundsWidth, m_iBoundsHeight)

		rSprite = New Rectangle(Sprite.X, Sprite.Y, Sprite.Width, Sprite.Height)

		rSect = Rectangle.Intersect(rBounds, rSprite)

		' True when the sprite's rectangle overlaps the window.
		Return Not rSect.IsEmpty
	End Function

	Private Sub CheckBoundaryCollisions(ByVal sprCheck As _Sprite)

		' Corners are tested before sides, so one tick raises at most one code. The top corners
		' need Y below 0 but the top side accepts Y = 0, so a sprite at X 0, Y 0 reports 5.
		If sprCheck.X + sprCheck.Width >= m_iBoundsWidth And _
			sprCheck.Y + sprCheck.Height >= m_iBoundsHeight Then
			RaiseEvent SpriteCollisionEdge(sprCheck, 2)
		ElseIf sprCheck.X <= 0 And sprCheck.Y + sprCheck.Height >= m_iBoundsHeight Then
			RaiseEvent SpriteCollisionEdge(sprCheck, 4)
		ElseIf sprCheck.X <= 0 And sprCheck.Y < 0 Then
			RaiseEvent SpriteCollisionEdge(sprCheck, 6)
		ElseIf sprCheck.X + sprCheck.Width >= m_iBoundsWidth And sprCheck.Y < 0 Then
			RaiseEvent SpriteCollisionEdge(sprCheck, 8)
		ElseIf sprCheck.X + sprCheck.Width >= m_iBoundsWidth Then
			RaiseEvent SpriteCollisionEdge(sprCheck, 1)
		ElseIf sprCheck.Y + sprCheck.Height >= m_iBoundsHeight Then
			RaiseEvent SpriteCollisionEdge(sprCheck, 3)
		ElseIf sprCheck.X <= 0 Then
			RaiseEvent SpriteCollisionEdge(sprCheck, 5)
		ElseIf sprCheck.Y <= 0 Then
			RaiseEvent SpriteCollisionEdge(sprCheck, 7)
		End If
	End Sub

	Private Sub GameWindow_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
		Dim EnumSprites As IEnumerator
		Dim Count As Int16
		'Find out which sprites we clicked on
		EnumSprites = m_sprSprites.GetEnumerator
		Count = 0


		Do While EnumSprites.MoveNext
			Dim spr As _Sprite

			spr = CType(EnumSprites.Current, _Sprite)
			If spr.IsActive Then
				' IntersectsPoint uses strict bounds, so a sprite at X 10 with width 20 is hit
				' only for x from 11 through 29.
				If spr.IntersectsPoint(e.X, e.Y) Then
					RaiseEvent SpriteCollisionMouse(spr, e.X, e.Y)
					Count += 1
				End If
			End If
		Loop
		If Count = 0 Then
			RaiseEvent SpriteCollisionMouse(Nothing, e.X, e.Y)
		End If
	End Sub
End Class
