// Stand-in for the host: what part 001 calls (icons and map markers, which 005 calls too, stand in Host.005.cs).
using System;
using Elnerex.MindManager.Interop;

namespace Elnerex.MindManager.Host
{
    public partial class ApplicationClass
    {
        System.Windows.Forms.Control Window => System.Windows.Forms.Control.FromHandle(new IntPtr(hWnd));
        public int Left => Window?.Left ?? 0;
        public int Top => Window?.Top ?? 0;
        public int Width => Window?.Width ?? 0;
        public int Height => Window?.Height ?? 0;
    }

    public class TopicColorClass : TopicColor
    {
        byte _a, _r, _g, _b;
        public void SetARGB(byte alpha, byte red, byte green, byte blue) { _a = alpha; _r = red; _g = green; _b = blue; }
        public void GetARGB(out byte alpha, out byte red, out byte green, out byte blue) { alpha = _a; red = _r; green = _g; blue = _b; }
    }

    public partial class NotesClass : Notes
    {
        public string Text { get; set; } = "";
        /// <summary>The text is kept as it was set.</summary>
        public void Commit() { }
    }

    public partial class TransactionClass
    {
        /// <summary>Ends a transaction that was started; the map holds its changes already.</summary>
        public void Commit() => IsExecuting = false;
    }
}
