using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Media;
 
namespace XNA_DEMO_19
{
    public class rotated
    {
        public Texture2D _Texture;
        public float _scale;
        public Vector2 _Position, _Direction, _origin;
        public float _Rotation;
        public float _speed;
        public rotated(Texture2D texture, float scale, Vector2 position, Vector2 direction, float rotation, float speed)
        {
            _Texture = texture;
            _scale = scale;
            _Position = position;
            _Direction = direction;
            _Rotation = rotation;
            _speed = speed;
            // The centre of the texture, so the rocket turns in place.
            _origin = new Vector2(texture.Width / 2f, texture.Height / 2f);
        }
        /// <summary>
        /// Points _Direction along _Rotation (0 is the texture's +X, as Draw turns it) and moves
        /// _Position by _speed along it.
        /// </summary>
        public void Update(GameTime gameTime)
        {
            float radians = MathHelper.ToRadians(_Rotation);
            _Direction = new Vector2((float)System.Math.Cos(radians), (float)System.Math.Sin(radians));
            _Position += _Direction * _speed;
        }
        /// <summary>
        /// Draws the texture turned about _origin, given in texture pixels. The rotation is stored
        /// in degrees and converted to radians here.
        /// </summary>
        public void Draw(SpriteBatch spriteBatch)
        {
            spriteBatch.Draw(_Texture, _Position, null, Color.White, MathHelper.ToRadians(_Rotation), _origin, _scale, SpriteEffects.None, 0);
        }
    }  
}
