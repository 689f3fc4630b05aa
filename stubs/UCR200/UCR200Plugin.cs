// Stand-in for the UCR200 pendant's driver, which cannot be had here: the same calls as the UCR201
// device class, every one answering 0 (no device stands behind them).
namespace Plugins
{
    public static class UCR200Plugin
    {
        public static int UCR200Settings(int LEDTime, int LCDTime, int LCDBrightness, int RFCh, int Region) { return 0; }

        public static int UCR200Display(int Line, char[] Txt, int InvStart, int InvStop) { return 0; }

        public static int UCR200Open() { return 0; }

        public static int UCR200Close() { return 0; }

        public static int UCR200Status(ref int Keyboard, ref int MPG, ref bool RFConnect, ref int RFSignal) { return 0; }
    }
}
