// Stand-in for the third-party chart control AxGlgoleLib.AxGlg: holds the resources the add-in sets and reads, draws them plainly, raises the control's events from the user's mouse and keys.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace AxGlgoleLib
{
    public delegate void _DGlgEvents_InputEventHandler(object sender, _DGlgEvents_InputEvent e);
    public delegate void _DGlgEvents_Input2EventHandler(object sender, _DGlgEvents_Input2Event e);
    public delegate void _DGlgEvents_SelectEventHandler(object sender, _DGlgEvents_SelectEvent e);
    public delegate void _DGlgEvents_TraceEventHandler(object sender, _DGlgEvents_TraceEvent e);

    public class AxGlg : Control, ISupportInitialize
    {
        // Resources by path ("Topics/Topic3/MoveX"); a leading "/" names the same resource.
        readonly Dictionary<string, double> _d = new Dictionary<string, double>();
        readonly Dictionary<string, string> _s = new Dictionary<string, string>();
        readonly Dictionary<string, double[]> _g = new Dictionary<string, double[]>();
        string _drawingFile;
        bool _pressed;

        public event EventHandler Ready, HCallback, VCallback;
        public event _DGlgEvents_InputEventHandler Input;
        public event _DGlgEvents_Input2EventHandler Input2;
        public event _DGlgEvents_SelectEventHandler SelectEvent;
        public event _DGlgEvents_TraceEventHandler Trace;

        public AxGlg()
        {
            DoubleBuffered = true;
            BackColor = Color.White;
        }

        /// <summary>
        /// In this stub OcxState only stores the value. In an ActiveX wrapper it comes from AxHost,
        /// where setting it applies the saved state to the control.
        /// </summary>
        public AxHost.State OcxState { get; set; }
        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>Loading a drawing raises HCallback, VCallback and then Ready, once the control is up.</summary>
        public string DrawingFile
        {
            get => _drawingFile;
            set
            {
                _drawingFile = value;
                if (IsHandleCreated) BeginInvoke(new Action(Load));
            }
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (_drawingFile != null) BeginInvoke(new Action(Load));
        }

        void Load()
        {
            if (!File.Exists(_drawingFile)) return;
            HCallback?.Invoke(this, EventArgs.Empty);
            VCallback?.Invoke(this, EventArgs.Empty);
            Ready?.Invoke(this, EventArgs.Empty);
        }

        static string Key(string name) => name.TrimStart('/');

        public void SetDResource(string name, double value) => _d[Key(name)] = value;
        public void SetSResource(string name, string value) => _s[Key(name)] = value;
        public void SetGResource(string name, double r, double g, double b) => _g[Key(name)] = new[] { r, g, b };
        public double GetDResource(string name) => _d.TryGetValue(Key(name), out var v) ? v : 0;
        public string GetSResource(string name) => _s.TryGetValue(Key(name), out var v) ? v : "";

        /// <summary>Shows the resources as they are now.</summary>
        public new void Update()
        {
            Invalidate();
            base.Update();
        }

        /// <summary>A bitmap handle of what the control shows.</summary>
        public long GenerateImage(int width, object viewport, int height)
        {
            using (var bitmap = new Bitmap(Math.Max(1, Width), Math.Max(1, Height)))
            {
                DrawToBitmap(bitmap, new Rectangle(0, 0, bitmap.Width, bitmap.Height));
                return bitmap.GetHbitmap().ToInt64();
            }
        }

        /// <summary>An object is shown when neither it nor an object holding it has Visibility 0.</summary>
        bool Visible(string path)
        {
            for (var p = path; p.Length > 0; p = p.Contains("/") ? p.Substring(0, p.LastIndexOf('/')) : "")
                if (_d.TryGetValue(p + "/Visibility", out var v) && v == 0) return false;
            return true;
        }

        // Drawing units run from 0 to 1 across the control, y upwards.
        PointF ToPixel(double x, double y) => new PointF((float)(x * Width), (float)((1 - y) * Height));

        /// <summary>Objects placed by MoveX and MoveY, with the rectangle each takes on screen.</summary>
        IEnumerable<(string path, RectangleF box, string text)> Placed(Graphics g)
        {
            foreach (var key in _d.Keys.Where(k => k.EndsWith("/MoveX")).ToList())
            {
                var path = key.Substring(0, key.Length - "/MoveX".Length);
                if (!Visible(path)) continue;
                var text = GetSResource(path + "/Text/String");
                var at = ToPixel(GetDResource(path + "/MoveX"), GetDResource(path + "/MoveY"));
                var size = text == "" ? new SizeF(4, 8) : g.MeasureString(text, Font);
                yield return (path, new RectangleF(at.X, at.Y - size.Height, size.Width + 4, size.Height), text);
            }
        }

        // Where the drawing's fixed texts stand, in drawing units.
        static readonly (string name, float x, float y)[] Texts =
        {
            ("MainHeader", .5f, .97f), ("TopHeader", .5f, .93f), ("BottomHeader", .5f, .04f), ("LeftHeader", .03f, .5f), ("RightHeader", .93f, .5f),
            ("TopArea/RectGroup0/Text", .25f, .89f), ("TopArea/RectGroup1/Text", .75f, .89f), ("BottomArea/RectGroup0/Text", .25f, .09f), ("BottomArea/RectGroup1/Text", .75f, .09f),
            ("LeftArea/RectGroup0/Text", .07f, .75f), ("LeftArea/RectGroup1/Text", .07f, .25f), ("RightArea/RectGroup0/Text", .9f, .75f), ("RightArea/RectGroup1/Text", .9f, .25f),
            ("DrawArea/RectGroup0/Text", .3f, .8f), ("DrawArea/RectGroup1/Text", .7f, .8f), ("DrawArea/RectGroup2/Text", .3f, .2f), ("DrawArea/RectGroup3/Text", .7f, .2f),
        };

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            var corner = ToPixel(.15, .85);
            var far = ToPixel(.85, .15);
            g.DrawRectangle(Pens.Gray, corner.X, corner.Y, far.X - corner.X, far.Y - corner.Y);
            foreach (var t in Texts)
            {
                if (!Visible(t.name)) continue;
                var at = ToPixel(t.x, t.y);
                var text = GetSResource(t.name + "/String");
                g.DrawString(text, Font, Brushes.Black, at.X - g.MeasureString(text, Font).Width / 2, at.Y);
            }
            foreach (var (path, box, text) in Placed(g))
            {
                var c = _g.FirstOrDefault(p => p.Key.StartsWith(path + "/")).Value;
                if (c != null) using (var b = new SolidBrush(Color.FromArgb((int)(c[0] * 255), (int)(c[1] * 255), (int)(c[2] * 255)))) g.FillRectangle(b, box);
                g.DrawRectangle(new Pen(Color.Black, 1 + (float)GetDResource(path + "/Text/Box/LineWidth")), box.X, box.Y, box.Width, box.Height);
                g.DrawString(text, Font, Brushes.Black, box.X + 2, box.Y);
            }
        }

        /// <summary>A press selects the objects under the pointer and grabs it; a move with the button held is a drag.</summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            int button = e.Button == MouseButtons.Right ? 3 : e.Button == MouseButtons.Middle ? 2 : 1;
            RaiseSelect("@@SelectionStart@@", button);
            using (var g = CreateGraphics())
                foreach (var o in Placed(g).Where(o => o.box.Contains(e.Location)).ToList()) RaiseSelect("/" + o.path, button);
            RaiseSelect("@@SelectionEnd@@", button);
            if (button != 1) return;
            _pressed = true;
            RaiseInput(e.Location, "GrabPointer", "");
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_pressed) RaiseInput(e.Location, "MouseMove", "Motion");
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (!_pressed) return;
            _pressed = false;
            RaiseInput(e.Location, "UngrabPointer", "");
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            Trace?.Invoke(this, new _DGlgEvents_TraceEvent { message = 256, wParam = (int)e.KeyCode });
        }

        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);
            Trace?.Invoke(this, new _DGlgEvents_TraceEvent { message = 257, wParam = (int)e.KeyCode });
        }

        void RaiseSelect(string name, int button) => SelectEvent?.Invoke(this, new _DGlgEvents_SelectEvent { selected_name = name, button = button });

        /// <summary>The pointer's place in drawing units is in ValueX and ValueY while the event runs.</summary>
        void RaiseInput(Point at, string action, string subAction)
        {
            SetDResource("ValueX", (double)at.X / Math.Max(1, Width));
            SetDResource("ValueY", 1 - (double)at.Y / Math.Max(1, Height));
            Input?.Invoke(this, new _DGlgEvents_InputEvent { origin = "$Widget", fullOrigin = "$Widget", format = "Window", action = action, subAction = subAction });
            Input2?.Invoke(this, new _DGlgEvents_Input2Event());
        }
    }

    public class _DGlgEvents_InputEvent { public string fullOrigin, origin, format, action, subAction; }
    public class _DGlgEvents_Input2Event { }
    public class _DGlgEvents_SelectEvent { public string selected_name; public int button; }
    public class _DGlgEvents_TraceEvent { public int message, wParam; }
}
