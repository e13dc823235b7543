// Stand-in for SLResizer of the outside library Klik.Windows.Forms.SizeLib (v3): when its main
// container changes size, every control inside is moved and sized in proportion, and its font is
// scaled (unless an SLControl entry says ResizeFont = false); AfterResize reports the scales.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Klik.Windows.Forms.SizeLib.v3
{
    public class AfterResizeEventArgs : EventArgs
    {
        public AfterResizeEventArgs(double x, double y, double font) { XScale = x; YScale = y; FontScale = font; }
        public double XScale { get; private set; }
        public double YScale { get; private set; }
        public double FontScale { get; private set; }
    }

    public class SLControl
    {
        public SLControl() { ResizeFont = true; }
        public Control Control { get; set; }
        public bool ResizeFont { get; set; }
    }

    public class SLResizer : Component, ISupportInitialize
    {
        private readonly List<SLControl> controls = new List<SLControl>();
        private readonly Dictionary<Control, float> fontSizes = new Dictionary<Control, float>();
        private Control mainContainer;
        private Size lastSize;

        public SLResizer(IContainer container)
        {
            if (container != null) container.Add(this);
        }

        public List<SLControl> Controls { get { return controls; } }
        public Size MainContainerStartSize { get; set; }
        public event EventHandler<AfterResizeEventArgs> AfterResize;

        public Control MainContainer
        {
            get { return mainContainer; }
            set
            {
                if (mainContainer != null) mainContainer.Resize -= MainContainer_Resize;
                mainContainer = value;
                if (mainContainer != null) mainContainer.Resize += MainContainer_Resize;
            }
        }

        public void BeginInit() { }

        public void EndInit()
        {
            if (mainContainer != null) lastSize = mainContainer.ClientSize;
        }

        private void MainContainer_Resize(object sender, EventArgs e)
        {
            Size now = mainContainer.ClientSize;
            // Before the window exists its size changes only by the form's own auto-scaling, which
            // scales the controls itself.
            if (!mainContainer.IsHandleCreated) { lastSize = now; return; }
            if (now.Width == 0 || now.Height == 0 || lastSize.Width == 0 || lastSize.Height == 0 || now == lastSize) return;
            double fx = (double)now.Width / lastSize.Width, fy = (double)now.Height / lastSize.Height;
            Size start = MainContainerStartSize.IsEmpty ? lastSize : MainContainerStartSize;
            double xs = (double)now.Width / start.Width, ys = (double)now.Height / start.Height, fs = Math.Min(xs, ys);
            lastSize = now;
            Scale(mainContainer.Controls, fx, fy, fs);
            if (AfterResize != null) AfterResize(this, new AfterResizeEventArgs(xs, ys, fs));
        }

        private void Scale(Control.ControlCollection children, double fx, double fy, double fs)
        {
            foreach (Control c in children)
            {
                if (c.Dock == DockStyle.None)
                    c.Bounds = new Rectangle((int)Math.Round(c.Left * fx), (int)Math.Round(c.Top * fy),
                        (int)Math.Round(c.Width * fx), (int)Math.Round(c.Height * fy));
                SLControl entry = controls.Find(s => s.Control == c);
                if (entry == null || entry.ResizeFont)
                {
                    if (!fontSizes.ContainsKey(c)) fontSizes[c] = c.Font.Size;
                    float size = (float)(fontSizes[c] * fs);
                    if (size > 0 && Math.Abs(size - c.Font.Size) > 0.01) c.Font = new Font(c.Font.FontFamily, size, c.Font.Style, c.Font.Unit);
                }
                Scale(c.Controls, fx, fy, fs);
            }
        }
    }
}
