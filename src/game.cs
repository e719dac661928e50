/*
 * Runs an 800x480 window where the arrow keys steer a rocket over a star background, and A, Z,
 * plus and minus rotate and zoom a following camera. Each Update reads the keyboard, moves the
 * rocket, recentres the camera on it and rebuilds the view matrix. Draw then renders both textures
 * through that matrix.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Media;


namespace XNA_DEMO_19
{
    public class Game : Microsoft.Xna.Framework.Game
    {
        private GraphicsDeviceManager graphics;
        private SpriteBatch spriteBatch;
		private Texture2D texture;
        private rotated directed;
        private camera cam;
        private Texture2D back;

        public Game()
        {
            graphics = new GraphicsDeviceManager(this);
            Window.Title = "Rocket and stars";
            graphics.PreferredBackBufferWidth = 800;
            graphics.PreferredBackBufferHeight = 480;
        }
        protected override void Initialize()
        {
            base.Initialize();
        }

        protected override void LoadContent()
        {
            // Create a new SpriteBatch, which can be used to draw textures.
            spriteBatch = new SpriteBatch(GraphicsDevice);
            cam = new camera(graphics.GraphicsDevice.Viewport);
            texture = Content.Load<Texture2D>(@"xnb\rocket");
            back = Content.Load<Texture2D>(@"xnb\star");
            // Starts at (50,50) facing +X. The speed of 1 is replaced on the first Update by the
            // Up key check.
            directed = new rotated(texture, 1f, new Vector2(50, 50), Vector2.Zero, 0, 1f);
            base.LoadContent();
        }

        protected override void UnloadContent()
        {
            base.UnloadContent();
        }

        protected override void Update(GameTime gameTime)
        {
            KeyboardState keyState = Keyboard.GetState();
            // Camera rotation is in radians, so 0.1 per frame is a little under six degrees.
            if (keyState.IsKeyDown(Keys.A)) cam.Rotation += 0.1f;
            keyState = Keyboard.GetState();
            if (keyState.IsKeyDown(Keys.Z)) cam.Rotation -= 0.1f;
            keyState = Keyboard.GetState();

            if (keyState.IsKeyDown(Keys.Add)) cam.Zoom += 0.1f;
            keyState = Keyboard.GetState();
            if (keyState.IsKeyDown(Keys.Subtract)) cam.Zoom -= 0.1f;
            keyState = Keyboard.GetState();
            if (keyState.IsKeyDown(Keys.Right)) 

               { 
                directed._Rotation += 3f;

                // Rocket heading is in degrees and wrapped, so 358 + 3 = 361 becomes 1.
                if (directed._Rotation > 360f)
                    directed._Rotation -= 360;  
                 }

            keyState = Keyboard.GetState();
            if (keyState.IsKeyDown(Keys.Left))
               {
                directed._Rotation -= 3f;

                if (directed._Rotation < 0f)
                    directed._Rotation += 360;  
                 }

            keyState = Keyboard.GetState();
            if (keyState.IsKeyDown(Keys.Up))
                directed._speed = 2;
            else
                directed._speed = 0;

            // The rocket moves before the camera is recentred, so the view follows this frame's
            // position rather than the last one.
            directed.Update(gameTime);
            // Bounds are 1200 plus texture width by 720 plus texture height, so the view's
            // top-left can go up to 400 plus width, 240 plus height.
            cam.setfocalpoint(directed._Position, new Vector2(graphics.PreferredBackBufferWidth * 1.5f + texture.Width, graphics.PreferredBackBufferHeight * 1.5f + texture.Height));
            cam.update();
            
            base.Update(gameTime);
        }

        protected override void Draw(GameTime gameTime)
        {
            // The view matrix passed here moves both the background and the rocket by the camera.
            spriteBatch.Begin(SpriteSortMode.Immediate, BlendState.AlphaBlend, null, null, null, null, cam.viewmatrix);
            spriteBatch.Draw(back, Vector2.Zero, Color.White);
            directed.Draw(spriteBatch);
            spriteBatch.End();
            base.Draw(gameTime);
        }
    }
}
