/*
 * Defines a class whose five methods, covering settings, display text, open, close and status,
 * each ignore their arguments and return 0.
 */
using System.Windows.Forms;
using System.Drawing;


namespace Plugins
{
    public class UCR201
    {
        public int UCR201Settings(int LEDTime, int LCDTime, int LCDBrightness, int RFCh, int Region)
        {
            return 0;
        }

        /// <summary>
        /// Txt is never read, so a null or empty array is accepted.
        /// </summary>
        public int UCR201Display(int Line, char[] Txt, int InvStart, int InvStop)
        {
            return 0;
        }

        public int UCR201Open()
        {
            return 0;
        }

        public int UCR201Close()
        {
            return 0;
        }

        /// <summary>
        /// None of the ref parameters is assigned, so callers get back the values they passed in.
        /// </summary>
        public int UCR201Status(ref int Keyboard, ref int MPG, ref bool RFConnect, ref int RFSignal)
        {
            return 0;
        }
    }
}
