using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Xunit;

namespace XNA_DEMO_19.Tests
{
    // Each test runs the real Game frame by frame under Xvfb, with the held keys put into
    // MonoGame's Keyboard as its SDL loop would.
    public class GameTests
    {
        [DllImport("libSDL2-2.0.so.0")]
        private static extern int SDL_PushEvent(byte[] sdlEvent);

        private static T Field<T>(object owner, string name)
        {
            return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
        }

        private static void Frame(Game game, params Keys[] keys)
        {
            typeof(Keyboard).GetMethod("SetKeys", BindingFlags.NonPublic | BindingFlags.Static)
                .Invoke(null, new object[] { new List<Keys>(keys) });
            game.RunOneFrame();
        }

        // MonoGame deletes a disposed game's GL context only during a later game's frames, when SDL
        // has been restarted and the context is stale; dropping them now, while SDL is down, lets
        // the tests start one game after another in this process.
        private static void DropDisposedContexts()
        {
            typeof(GraphicsDevice).GetMethod("DisposeContexts", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
        }

        // One Update a frame, however slow the software renderer draws.
        private static Game Start()
        {
            DropDisposedContexts();
            Game game = new Game { IsFixedTimeStep = false };
            Frame(game);
            return game;
        }

        [Fact]
        public void Start_DrawsTheRocketAt50_50OverTheStars()
        {
            using (Game game = Start())
            {
                Assert.Equal("Rocket and stars", game.Window.Title);
                Assert.Equal(new Vector2(50, 50), Field<rotated>(game, "directed")._Position);
                Color[] pixels = new Color[800 * 480];
                game.GraphicsDevice.GetBackBufferData(pixels);
                Assert.Equal(new Color(255, 140, 0), pixels[50 * 800 + 50]);
                Assert.Equal(new Color(10, 10, 40), pixels[400 * 800 + 400]);
            }
        }

        // Main runs on this thread, MonoGame's UI thread, while another waits for its game to be
        // running and then sends SDL_QUIT, the event SDL sends when the last window is closed.
        [Fact]
        public void ClosingTheWindow_EndsMain()
        {
            Type xna = typeof(Microsoft.Xna.Framework.Game);
            Thread closer = new Thread(() =>
            {
                object running = null;
                while (running == null || !(bool)xna.GetProperty("Initialized", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(running))
                {
                    Thread.Sleep(100);
                    running = xna.GetProperty("Instance", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
                }
                byte[] quit = new byte[56];
                BitConverter.GetBytes(0x100).CopyTo(quit, 0);
                SDL_PushEvent(quit);
            });
            DropDisposedContexts();
            closer.Start();
            typeof(Game).Assembly.GetType("XNA_DEMO_19.mdlmain").GetMethod("Main").Invoke(null, null);
            closer.Join();
        }

        [Theory]
        [InlineData(Keys.Right, 0f, 3f)]
        [InlineData(Keys.Right, 359f, 2f)]
        [InlineData(Keys.Left, 1f, 358f)]
        public void TurnKeys_TurnTheRocketThreeDegreesWithin0To360(Keys key, float from, float expected)
        {
            using (Game game = Start())
            {
                rotated rocket = Field<rotated>(game, "directed");
                rocket._Rotation = from;
                Frame(game, key);
                Assert.Equal(expected, rocket._Rotation);
            }
        }

        [Fact]
        public void Up_MovesTheRocketTwoPixelsAFrameAlongItsHeading_AndReleaseStopsIt()
        {
            using (Game game = Start())
            {
                rotated rocket = Field<rotated>(game, "directed");
                rocket._Rotation = 90f;
                Frame(game, Keys.Up);
                Frame(game, Keys.Up);
                Assert.Equal(50.0, rocket._Position.X, 3);
                Assert.Equal(54.0, rocket._Position.Y, 3);
                Frame(game);
                Assert.Equal(54.0, rocket._Position.Y, 3);
            }
        }

        // The 800x480 view is centred on the rocket and kept within 1264x752.
        [Theory]
        [InlineData(600f, 400f, 200f, 160f)]
        [InlineData(50f, 50f, 0f, 0f)]
        [InlineData(1250f, 740f, 464f, 272f)]
        public void Camera_FollowsTheRocketWithinTheBounds(float x, float y, float left, float top)
        {
            using (Game game = Start())
            {
                Field<rotated>(game, "directed")._Position = new Vector2(x, y);
                Frame(game);
                camera cam = Field<camera>(game, "cam");
                Assert.Equal(new Vector2(left, top), cam.position);
                Assert.Equal(Matrix.CreateTranslation(-left, -top, 0f), cam.viewmatrix);
            }
        }

        [Theory]
        [InlineData(Keys.A, 0.1)]
        [InlineData(Keys.Z, -0.1)]
        public void RotateKeys_TurnTheViewATenthOfARadian(Keys key, double expected)
        {
            using (Game game = Start())
            {
                Frame(game, key);
                camera cam = Field<camera>(game, "cam");
                Assert.Equal(expected, cam.Rotation, 5);
                Assert.Equal(Matrix.CreateRotationZ(cam.Rotation), cam.viewmatrix);
            }
        }

        [Theory]
        [InlineData(Keys.Add, 1f, 1.1)]
        [InlineData(Keys.Subtract, 0.15f, 0.1)]
        public void ZoomKeys_ChangeTheZoomByATenth_NeverBelowATenth(Keys key, float from, double expected)
        {
            using (Game game = Start())
            {
                camera cam = Field<camera>(game, "cam");
                cam.Zoom = from;
                Frame(game, key);
                Assert.Equal(expected, cam.Zoom, 5);
            }
        }
    }
}
