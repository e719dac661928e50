/*
 * Entry point: runs the game loop and disposes the game when it ends.
 */
using System;

namespace XNA_DEMO_19
{
    static class mdlmain
    {
        [STAThread]
        public static void Main()
        {
            using (Game game = new Game())
            { game.Run(); }
        }
    }
  
}
