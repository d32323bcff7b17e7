''' <summary>
''' Wraps one _Sprite and forwards every member to it, so all state lives in the wrapped object.
''' GameWindow's methods take the _Sprite itself: Value hands it out for SpriteAdd and accepts one
''' back from GetSprite. The parameterless constructor leaves the wrapped object Nothing, so Value
''' must be set before any other member is used.
''' </summary>
Public Class Sprite
	Private sp As _Sprite

	Public Sub New()

	End Sub

	Public Sub New(ByVal FileName As String, ByVal FrameCount As Integer, ByVal FrameWidth As Integer, ByVal FrameHeight As Integer, ByVal FramesPerRow As Integer)
		sp = new _Sprite(FileName, FrameCount, FrameWidth, FrameHeight ,FramesPerRow)
	End Sub

	Public Sub New(ByVal Bitmap As System.Drawing.Bitmap, ByVal FrameCount As Integer, ByVal FrameWidth As Integer, ByVal FrameHeight As Integer, ByVal FramesPerRow As Integer)
		sp = new _Sprite(Bitmap, FrameCount, FrameWidth, FrameHeight, FramesPerRow)
	End Sub

    Public Property Value() As _Sprite
        Get
            Return Me.sp
        End Get
        Set(ByVal Value As _Sprite)
            Me.sp = Value
        End Set
    End Property

	Public Property IsActive() As Boolean
		Get
			Return sp.IsActive
		End Get
		Set(ByVal Value As Boolean)
			sp.IsActive = Value
		End Set
	End Property

	''' <summary>
	''' A positive value also reactivates the sprite. Each Animate then counts it down and
	''' deactivates the sprite at zero, while the default of -1 never expires.
	''' </summary>
	Public Property LifeTimeCounter() As Integer
		Get
			Return sp.LifeTimeCounter
		End Get
		Set(ByVal Value As Integer)
			sp.LifeTimeCounter = Value
		End Set
	End Property

	Public Property X() As Integer
		Get
			Return sp.X
		End Get
		Set(ByVal Value As Integer)
			sp.X = Value
		End Set
	End Property

	Public Property Y() As Integer
		Get
			Return sp.Y
		End Get
		Set(ByVal Value As Integer)
			sp.Y = Value
		End Set
	End Property

	Public ReadOnly Property Width() As Integer
		Get
			Return sp.Width
		End Get
	End Property

	Public ReadOnly Property Height() As Integer
		Get
			Return sp.Height
		End Get
	End Property

	''' <summary>
	''' Setting Direction or Velocity recomputes the per-tick X and Y step from both values. With
	''' Velocity 5 and Direction 0, each Animate moves the sprite 5 pixels right.
	''' </summary>
	Public Property Direction() As Integer
		Get
			Return sp.Direction
		End Get
		Set(ByVal Value As Integer)
			sp.Direction = Value
		End Set
	End Property

	Public Property Velocity() As Integer
		Get
			Return sp.Velocity
		End Get
		Set(ByVal Value As Integer)
			sp.Velocity = Value
		End Set
	End Property

	Public Function IntersectsPoint(ByVal x As Integer, ByVal y As Integer) As Boolean
		Return sp.IntersectsPoint(x, y)
	End Function


	''' <summary>
	''' This is not range-checked, and Display indexes the frame array with it, so keep it from 0 to
	''' the frame count minus one.
	''' </summary>
	Public Property CurrentFrame() As Integer
		Get
			Return sp.CurrentFrame
		End Get
		Set(ByVal Value As Integer)
			sp.CurrentFrame = Value
		End Set
	End Property

	''' <summary>
	''' Setting this to True also clears IsActive, so the sprite stops drawing and colliding before
	''' DeleteMarkedSprites removes it.
	''' </summary>
	Public Property MarkedForDelete() As Boolean
		Get
			Return sp.MarkedForDelete
		End Get
		Set(ByVal Value As Boolean)
			sp.MarkedForDelete = Value
		End Set
	End Property

	''' <summary>
	''' Animate steps this many frames per tick. With 4 frames, frame 3 and speed 2 going forward,
	''' the result is frame 1; a speed of 0 freezes the animation.
	''' </summary>
	Public Property FrameSpeed() As Integer
		Get
			Return sp.FrameSpeed
		End Get
		Set(ByVal Value As Integer)
			sp.FrameSpeed = Value
		End Set
	End Property

	'Takes in a Boolean and sets the sprite’s frame direction
	Public Sub SetFrameDirection(ByVal Forward As Boolean)
		' Animate steps forward only when FrameDirection equals DirectionForward, and backward for
		' any other value.
		If Forward Then
			sp.FrameDirection = sp.DirectionForward
		Else
			sp.FrameDirection = sp.DirectionBackward
		End If
	End Sub

End Class
