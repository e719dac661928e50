' Ties a Farseer physics body to a texture so it can be drawn with SpriteBatch, converting between
' screen pixels and simulation units at 100 pixels per unit. The constructor builds a dynamic
' rectangular body from a pixel size and keeps that size in units, while Position and Size convert
' on every read and write. Draw takes the body's position and rotation on each call, so it shows
' whatever the latest world step produced. CreateBodyFromImage separately builds a compound body
' from the texture's pixel outline.
Imports FarseerPhysics
Imports FarseerPhysics.Dynamics
Imports FarseerPhysics.Common
Imports FarseerPhysics.Common.Decomposition
Imports FarseerPhysics.Factories

Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Namespace XNA_DEMO_19
Public Class DrawablePhysicsObject
    ''' <summary>
    ''' The two factors must stay reciprocal, so 150 pixels becomes 1.5 units and reads back as 150.
    ''' </summary>
    Public Const unitToPixel As Single = 100
    Public Const pixelToUnit As Single = 0.01

    Public body As Body
    Public texture As Texture2D

    ''' <summary>
    ''' Held in simulation units, and Size multiplies it by unitToPixel on read.
    ''' </summary>
    Private m_size As Vector2

    Public Property Position As Vector2

        Get
            Return body.Position * unitToPixel
        End Get

        Set(ByVal value As Vector2)
            body.Position = value * pixelToUnit
        End Set

    End Property

    Public Property Size As Vector2

        Get
            Return m_size * unitToPixel
        End Get

        Set(ByVal value As Vector2)
            m_size = value * pixelToUnit
        End Set

    End Property

    Public Sub New(ByVal world As World, ByVal texture As Texture2D, ByVal size As Vector2, ByVal mass As Single)

        ' The width and height are scaled to units, and the density of 1 makes the body's mass
        ' follow from its area.
        body = BodyFactory.CreateRectangle(world,
                                           size.X * pixelToUnit,
                                           size.Y * pixelToUnit,
                                           1)
        body.BodyType = BodyType.Dynamic

        Me.Size = size
        Me.texture = texture

    End Sub

    Public Sub Draw(ByVal spriteBatch As SpriteBatch)

        ' The origin at the texture centre lines up with the body's centre position, and the scale
        ' stretches the texture to Size. For example, a Size of 200x100 with a 100x50 texture
        ' gives a scale of 2x2.
        spriteBatch.Draw(texture,
                         Position,
                         Nothing,
                         Color.White,
                         body.Rotation,
                         New Vector2(texture.Width / 2, texture.Height / 2),
                         New Vector2(Size.X / texture.Width,
                                     Size.Y / texture.Height),
                         SpriteEffects.None,
                         0)

    End Sub

    Public Function CreateBodyFromImage(ByVal world As World) As Body
        'An array to hold our pixels
        Dim data = New UInteger(texture.Width * texture.Height - 1) {}

        ' GetData fills the array row by row, so its length must equal Width times Height.
        texture.GetData(data)

        'We use the marching squares algorithm to create a rough polygon outline.
        'It's not perfect, but it gives a nice outline.
        Dim vertices As Vertices = PolygonTools.CreatePolygon(data, texture.Width)

        'Now that we have a nice outline, we need to partition it into triangles for the engine to process.
        Dim convexPolygons As List(Of Vertices) = Triangulate.ConvexPartition(vertices, TriangulationAlgorithm.Bayazit, True, 1.0E-03F)
        ' Returns a new body in the world with density 1, and the body field is left unchanged.
        Return BodyFactory.CreateCompoundPolygon(world, convexPolygons, 1)
    End Function

End Class
End Namespace
