using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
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
