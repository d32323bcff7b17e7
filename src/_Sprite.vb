Option Strict On
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' One sprite: frames cut from a sheet, position, speed, and an optional lifetime counted in
''' Animate calls.
''' </summary>
Public Class _Sprite
	'Sprite variables
	Private Const NUM_FRAMES As Integer = 256
	Private m_bIsActive As Boolean 'Defines whether the sprite is active
	Private m_iDirAngle As Integer 'Angle at which sprite moves
	Private m_iVelocity As Integer 'Number of pixels sprite moves
	Private m_XLoc As Integer 'Coordinates of sprite
	Private m_YLoc As Integer
	Public m_XLocLast As Integer 'Last location of sprite
	Public m_YLocLast As Integer
	Private m_XSpd As Double 'X and Y speed
	Private m_YSpd As Double
	Private m_bMarkedForDelete As Boolean 'Marked for deletion
	Public DirectionForward As Integer = 0
	Public DirectionBackward As Integer = 1
	'Frame variables
	Private m_iTotalFrames As Integer 'Total number of frames in the sprite
	Private m_iCurFrame As Integer 'Current frame being displayed
	Private m_iFrameSpeed As Integer 'Animates the sprite to change frames
	Private m_iFrameWidth As Integer 'Width and height of the sprite
	Private m_iFrameHeight As Integer
	''' <summary>
	''' VB sizes this array as NUM_FRAMES + 1 (257 slots). A FrameCount above 257 makes Load throw
	''' IndexOutOfRangeException.
	''' </summary>
	Private m_bmFrames(NUM_FRAMES) As Bitmap 'Array of bitmap objects that holds the frames
	Private m_iFrameDirection As Integer 'Frame direction being animated
	''' <summary>
	''' -1 means no lifetime. Animate counts down only while the value is positive.
	''' </summary>
	Private m_iLifeTimeCounter As Integer = -1
	'Transparency settings used when drawing
	Private imaTransparency As New ImageAttributes


	Public Sub New(ByVal FileName As String, ByVal FrameCount As Integer, ByVal FrameWidth As Integer, ByVal FrameHeight As Integer, ByVal FramesPerRow As Integer)
		'Opens the file
		IsActive = True
		Load(FileName, FrameCount, FrameWidth, FrameHeight, FramesPerRow)
	End Sub

	Public Sub New(ByVal Bitmap As Bitmap, ByVal FrameCount As Integer, ByVal FrameWidth As Integer, ByVal FrameHeight As Integer, ByVal FramesPerRow As Integer)
		IsActive = True
		Load(Bitmap, FrameCount, FrameWidth, FrameHeight, FramesPerRow)
	End Sub

	Public Property IsActive() As Boolean	'Return Sprite State
		Get
			Return (m_bIsActive)
		End Get
		Set(ByVal Value As Boolean)
			m_bIsActive = Value
		End Set
	End Property

	Public Property LifeTimeCounter() As Integer
		Get
			Return m_iLifeTimeCounter
		End Get
		Set(ByVal Value As Integer)
			m_iLifeTimeCounter = Value
			' A positive lifetime reactivates the sprite. Zero or a negative value leaves IsActive
			' as it is.
			If m_iLifeTimeCounter > 0 Then
				IsActive = True
			End If
		End Set
	End Property

	Public Property X() As Integer	'Get Position of the sprite
		Get
			Return (m_XLoc)
		End Get
		Set(ByVal Value As Integer)
			m_XLoc = Value
		End Set
	End Property

	Public Property Y() As Integer
		Get
			Return (m_YLoc)
		End Get
		Set(ByVal Value As Integer)
			m_YLoc = Value
		End Set
	End Property

	Public ReadOnly Property Width() As Integer	'Get the size of the sprite
		Get
			Return (m_iFrameWidth)
		End Get
	End Property

	Public ReadOnly Property Height() As Integer
		Get
			Return (m_iFrameHeight)
		End Get
	End Property

	Public Property Direction() As Integer	'Get the direction at which the sprite is traveling
		Get            
			Return (m_iDirAngle)
		End Get
		Set(ByVal Value As Integer)
			Dim dAngle As Double

			m_iDirAngle = Value
			' Converts degrees to radians (pi/180). Screen y grows downward, so 90 moves down.
			' Direction 45 with Velocity 10 gives about 7.07 for both speeds.
			dAngle = m_iDirAngle * 0.0174532925199433R
			m_XSpd = m_iVelocity*Math.Cos(dAngle)
			m_YSpd = m_iVelocity*Math.Sin(dAngle)

		End Set
	End Property

	Public Property Velocity() As Integer	'Get the current velocity of the sprite
		Get
			Return (m_iVelocity)
		End Get
		Set(ByVal Value As Integer)	'Set the velocity of the sprite
			Dim dAngle As Double

			' Both Velocity and Direction recompute the speeds, so they can be set in either
			' order.
			m_iVelocity = Value

			dAngle = m_iDirAngle * 0.0174532925199433R
			m_XSpd = m_iVelocity*Math.Cos(dAngle)
			m_YSpd = m_iVelocity*Math.Sin(dAngle)

		End Set
	End Property

	Public Function IntersectsPoint(ByVal x As Integer, ByVal y As Integer) As Boolean
		' The comparisons are strict, so a point on the border does not hit. With X = 10 and Width
		' = 20, only x from 11 to 29 hits.
		If x > Me.X And x < (Me.X + Me.Width) And y > Me.Y And y < Height + Me.Y Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Display skips pixels of exactly this colour. SpriteAdd calls this with the window's colour.
	''' </summary>
	Public Sub setDrawSetTransparentColor(ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte)
		Dim clr As Color = Color.FromArgb(red, green, blue)
		' Set the transparent color
		imaTransparency.SetColorKey(clr, clr)
	End Sub

	''' <summary>
	''' Copies the background under the last drawn position back into the buffer. This clears the
	''' sprite before the next frame is drawn.
	''' </summary>
	Public Overloads Sub EraseSprite(ByVal g As Graphics, ByVal bmBack As Bitmap)
		Dim rectSource As Rectangle
		Dim rectDest As New Rectangle(m_XLocLast, m_YLocLast, m_iFrameWidth, _
		m_iFrameHeight)

		rectSource = New Rectangle(m_XLocLast, m_YLocLast, m_iFrameWidth, _
		m_iFrameHeight)

		g.DrawImage(bmBack, rectDest, _
			rectSource, GraphicsUnit.Pixel)
	End Sub

	Public Overloads Sub Display(ByVal g As Graphics) 'Draw the sprite
		' CurrentFrame is not range-checked. An index without a loaded frame fails here.
		Dim rectDest As New Rectangle(m_XLoc, m_YLoc, m_bmFrames(m_iCurFrame).Width, m_bmFrames(m_iCurFrame).Height)

		g.DrawImage(m_bmFrames(m_iCurFrame), rectDest, 0, 0, m_bmFrames(m_iCurFrame).Width, m_bmFrames(m_iCurFrame).Height, GraphicsUnit.Pixel, imaTransparency)
	End Sub

	Public Sub NextFrame()	'Get the next frame based on the m_iCurFrame
		' Wraps around the frame count. With no frames loaded, Mod by zero throws
		' DivideByZeroException.
		m_iCurFrame = (m_iCurFrame + 1) Mod m_iTotalFrames
	End Sub

	Public Sub PrevFrame()
		m_iCurFrame -= 1
		If m_iCurFrame < 0 Then
			m_iCurFrame = m_iTotalFrames - 1
		End If
	End Sub

	Public Property CurrentFrame() As Integer
		Get
			Return (m_iCurFrame)
		End Get
		Set(ByVal Value As Integer)
			m_iCurFrame = Value
		End Set
	End Property

	Public Property MarkedForDelete() As Boolean	
		Get
			Return (m_bMarkedForDelete)
		End Get
		Set(ByVal Value As Boolean)
			' Marking deactivates the sprite. Clearing the mark does not reactivate it.
			m_bMarkedForDelete = Value
			If m_bMarkedForDelete Then
				IsActive = False
			End If
		End Set
	End Property

	Public Sub Animate()
		Dim i As Integer

		'Animate the sprite
		For i = 1 To FrameSpeed
			' Steps FrameSpeed frames per call, so 0 or less holds the frame still. With 4 frames,
			' frame 3 and FrameSpeed 2 lead to frame 1.
			If FrameDirection = DirectionForward Then
				NextFrame()
			Else
				PrevFrame()
			End If
		Next

		' Converting to Integer rounds to the nearest whole number, so a speed of 0.4 never moves
		' the sprite. A speed of 7.07 moves it 7.
		m_XLoc = m_XLoc + CType(m_XSpd, Integer)
		m_YLoc = m_YLoc + CType(m_YSpd, Integer)

		' At zero the sprite only deactivates. It stays in the window's list until it is marked
		' and deleted.
		If LifeTimeCounter > 0 Then 'Life time over, deactivate
			LifeTimeCounter -= 1
			If LifeTimeCounter = 0 Then
				IsActive = False
			End If
		End If
	End Sub

	Public Property FrameSpeed() As Integer	'Get the rate at which the sprite is animated
		Get 
			Return (m_iFrameSpeed)
		End Get
		Set(ByVal Value As Integer)	'Set the rate at which the sprite is animated
			m_iFrameSpeed = Value
		End Set
	End Property

	Public Property FrameDirection() As Integer	'Get the animated rotation for sprite
		Get
			Return (m_iFrameDirection)
		End Get
		Set(ByVal Value As Integer)
			m_iFrameDirection = Value
		End Set
	End Property

	Private Overloads Sub Load(ByVal sFileName As String, ByVal iFrameCount As Integer, ByVal iFrameWidth As Integer, ByVal iFrameHeight As Integer, ByVal iFramesPerRow As Integer)
		'Open the .bmp file
		Dim bImage As New Bitmap(sFileName)

		Load(bImage, iFrameCount, iFrameWidth, iFrameHeight, iFramesPerRow)

		'The frames are copies, so the file's bitmap is released
		bImage.Dispose()
	End Sub

	Private Overloads Sub Load(ByVal b As Bitmap, ByVal iFrameCount As Integer, ByVal iFrameWidth As Integer, ByVal iFrameHeight As Integer, ByVal iFramesPerRow As Integer)
		Dim i, x As Integer
		Dim y As Integer
		Dim r As Rectangle
		Dim rSrc As Rectangle
		Dim g As Graphics

		'Check for a valid frame size
		If iFrameWidth < 1 Or iFrameHeight < 1 Then
			Throw New Exception("_Sprite.Load: Invalid frame size.")
		End If

		'Create new bitmaps for each frame
		For i = 0 To iFrameCount - 1
			m_bmFrames(i) = New Bitmap(iFrameWidth, iFrameHeight)
			m_iTotalFrames = m_iTotalFrames + 1
		Next i

		'Loop through each row and column reading in frames
		For i = 0 To iFrameCount - 1
			'Move to the next row of frames
			If i > 0 And i Mod iFramesPerRow = 0 Then
				y += iFrameHeight
				x = 0
			End If

			g = Graphics.FromImage(m_bmFrames(i))

			r = New Rectangle(0, 0, iFrameWidth, iFrameHeight)
			rSrc = New Rectangle(x, y, iFrameWidth, iFrameHeight)

			g.DrawImage(b, r, rSrc, GraphicsUnit.Pixel)

			x += iFrameWidth
			g.Dispose()
		Next i

		' Width and Height come from these arguments, not from the frame bitmaps. Collision and
		' erase use them.
		m_iFrameWidth = iFrameWidth
		m_iFrameHeight = iFrameHeight
	End Sub
End Class
