' Places a _GameWindow control on a host form and passes its sprite, background, transparency and
' tick calls straight through to it. The constructor sizes the child control before calling
' getDrawInit, because that call sizes the drawing buffers from the control's client area at that
' moment. The child's collision and mouse events become four parameterless events. The sprites,
' edge code and coordinates involved are stored in public fields for handlers to read.
Option Strict On
Imports System
Imports System.Drawing
Public Class GameWindow
	Implements IDisposable

	Public Event CollisionEdge As EventHandler
	Public Event Collision As EventHandler
	Public Event CollisionMouse As EventHandler
	Public Event NoCollisionMouse As EventHandler

	''' <summary>
	''' Each array is passed as the event sender: element 0 is this wrapper and element 1 the
	''' event's name, so a shared handler can tell the events apart by casting sender to Object().
	''' </summary>
	Private CollisionEdgeObject() As Object
	Private CollisionObject() As Object
	Private CollisionMouseObject() As Object
	Private NoCollisionMouseObject() As Object

	''' <summary>
	''' These fields are overwritten just before an event is raised, and only the fields that event
	''' concerns are written, so Sprite2 and Edge keep values from older events.
	''' </summary>
	Public Sprite1 As _Sprite
	Public Sprite2 As _Sprite
	Public Edge As Integer
	Public X As Integer
	Public Y As Integer

	Private WithEvents gw As _GameWindow


	Public Sub New(ByVal Form As System.Windows.Forms.Control, ByVal Left As Integer, ByVal Top As Integer, ByVal Width As Integer, ByVal Height As Integer)
		gw = New _GameWindow
		gw.Left = Left
		gw.Top = Top
		gw.Width = Width
		gw.Height = Height

		ReDim CollisionEdgeObject(1)
		CollisionEdgeObject(0) = Me
		CollisionEdgeObject(1) = "CollisionEdge"

		ReDim CollisionObject(1)
		CollisionObject(0) = Me
		CollisionObject(1) = "Collision"

		ReDim CollisionMouseObject(1)
		CollisionMouseObject(0) = Me
		CollisionMouseObject(1) = "CollisionMouse"

		ReDim NoCollisionMouseObject(1)
		NoCollisionMouseObject(0) = Me
		NoCollisionMouseObject(1) = "NoCollisionMouse"

		Form.Controls.Add(gw)

		gw.getDrawInit()
	End Sub

	Public ReadOnly Property DLLVersion() As Double
		Get
			Return 1.2
		End Get
	End Property

	Public Sub Dispose() Implements IDisposable.Dispose
		If gw Is Nothing Then Exit Sub
		gw.Dispose()
	End Sub

	''' <summary>
	''' CheckBoundaryCollisions supplies the edge code. It uses 1, 3, 5 and 7 for the right, bottom,
	''' left and top sides, and 2, 4, 6 and 8 for the bottom-right, bottom-left, top-left and
	''' top-right corners.
	''' </summary>
	Private Sub gw_SpriteCollisionEdge(ByVal sprSprite As _Sprite, ByVal iEdge As Integer) Handles gw.SpriteCollisionEdge
		Sprite1 = sprSprite
		Edge = iEdge
		RaiseEvent CollisionEdge(CollisionEdgeObject, Nothing)
	End Sub

	''' <summary>
	''' The intersection centre in iX and iY is dropped, so X and Y still hold the latest mouse
	''' position.
	''' </summary>
	Private Sub gw_SpriteCollision(ByVal sprSprite1 As _Sprite, ByVal sprSprite2 As _Sprite, ByVal iX As Integer, ByVal iY As Integer) Handles gw.SpriteCollision
		Sprite1 = sprSprite1
		Sprite2 = sprSprite2
		RaiseEvent Collision(CollisionObject, Nothing)
	End Sub

	''' <summary>
	''' One click raises one CollisionMouse per active sprite under the pointer, or exactly one
	''' NoCollisionMouse if none was hit.
	''' </summary>
	Private Sub gw_SpriteCollisionMouse(ByVal sprSprite As _Sprite, ByVal ix As Integer, ByVal iy As Integer) Handles gw.SpriteCollisionMouse
		X = ix
		Y = iy

		If sprSprite IsNot Nothing Then
			Sprite1 = sprSprite
			RaiseEvent CollisionMouse(CollisionMouseObject, Nothing)
		Else
			RaiseEvent NoCollisionMouse(NoCollisionMouseObject, Nothing)
		End If
	End Sub

	Public Sub DrawBackgroundImage(ByVal Filename As String)
		gw.DrawBackgroundImage(Filename, 0, 0)
	End Sub

	''' <summary>
	''' The child disposes the bitmap after drawing it, so the caller must not use it again.
	''' </summary>
	Public Sub DrawBackgroundImage(ByVal Bitmap As Bitmap)
		gw.DrawBackgroundImage(Bitmap, 0, 0)
	End Sub

	Public Sub SetTransparentColor1(ByVal clr As Color)
		gw.SetTransparentColor1(clr)
	End Sub

	Public Sub SpriteAdd(ByVal sprSprite As _Sprite)
		gw.SpriteAdd(sprSprite)
	End Sub

	Public Function GetSprite(ByVal Index As Integer) As _Sprite
		Return gw.GetSprite(Index)
	End Function

	Public Function SpritesCount() As Integer
		Return gw.SpritesCount
	End Function

	Public Function SpriteIndex(ByVal Sprite As _Sprite) As Integer
		Return gw.SpriteIndex(Sprite)
	End Function

	Public Sub DeleteMarkedSprites()
		gw.DeleteMarkedSprites()
	End Sub

	Public Sub Tick()
		gw.Tick()
	End Sub


	''' <summary>
	''' This is read live from the control, whereas the edge checks use the size captured by
	''' getDrawInit.
	''' </summary>
	Public ReadOnly Property Width() As Integer
		Get
			Return gw.ClientSize.Width
		End Get
	End Property

	Public ReadOnly Property Height() As Integer
		Get
			Return gw.ClientSize.Height
		End Get
	End Property
End Class
