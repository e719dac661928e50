/*
 * Keeps a 2D view offset, rotation and zoom, and turns them into a view matrix. Call setfocalpoint
 * before update each frame so the matrix uses the new position.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace XNA_DEMO_19
{
    public class camera
    {
        public Vector2 position;
        public Matrix viewmatrix;
        private int _Width;
        private int _Height;
        private float _zoom;
        /// <summary>
        /// Zoom is floored at 0.1, so the minus key never reaches zero scale.
        /// </summary>
        public float Zoom
        {
            get { return _zoom;   }
            set { _zoom = value;
            if(_zoom<0.1f)
                _zoom = 0.1f;
            }
        }
        private float _rotation;
        public float Rotation
        {
            get { return _rotation;  }
            set {_rotation = value;   }
        }
        public camera(Viewport viewport)
        {
            _Width = viewport.Width;
            _Height = viewport.Height;
            _zoom = 1f;
            _rotation = 0f;
        }
        /// <summary>
        /// Centres the view on focalpoint, clamped so the view stays within (0, 0) to bounds.
        /// </summary>
        public void setfocalpoint(Vector2 focalpoint, Vector2 bounds)
        {
            // Position is the view's top-left corner. With an 800x480 viewport, a focal point of
            // (50,50) gives (-350,-190), which is clamped to (0,0).
            position = Vector2.Clamp(focalpoint - new Vector2(_Width / 2f, _Height / 2f), Vector2.Zero,
                bounds - new Vector2(_Width, _Height));
        }
        public void update()
        {
            // Translation is applied first, so rotation and zoom pivot about the view's top-left
            // corner, not its centre.
            viewmatrix = Matrix.CreateTranslation(new Vector3(-position, 0f)) *
                Matrix.CreateRotationZ(_rotation) *
                      Matrix.CreateScale(new Vector3(_zoom, _zoom, 1f));
        }
    }
}
