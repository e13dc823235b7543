// Stand-in for SBButton of the outside library Sysbytes.ControlLibrary: a button that paints itself
// from a style (two back colours as a gradient, a highlight whose opacity fades from top to middle,
// text colour and font, optionally rounded corners), switching to MouseOverStyle under the mouse.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Sysbytes.ControlLibrary
{
    public class SBButtonStyle
    {
        public Color BackColor1 = SystemColors.Control;
        public Color BackColor2 = SystemColors.Control;
        public Color GlowColor = Color.White;
        public int HightLightOpacity1 = 0;
        public int HightLightOpacity2 = 0;
        public Color TextColor = SystemColors.ControlText;
        public Font Font = Control.DefaultFont;
    }

    public class SBButton : Button
    {
        private bool mouseOver;

        public SBButton()
        {
            DefaultStyle = new SBButtonStyle();
            MouseOverStyle = DefaultStyle;
            RoundedCorners = true;
            ShowFocusCue = true;
        }

        public object Tag2 { get; set; }
        public SBButtonStyle DefaultStyle { get; set; }
        public SBButtonStyle MouseOverStyle { get; set; }
        public bool RoundedCorners { get; set; }
        public bool ShowFocusCue { get; set; }

        protected override void OnMouseEnter(EventArgs e) { mouseOver = true; Invalidate(); base.OnMouseEnter(e); }
        protected override void OnMouseLeave(EventArgs e) { mouseOver = false; Invalidate(); base.OnMouseLeave(e); }

        protected override void OnPaint(PaintEventArgs e)
        {
            SBButtonStyle s = mouseOver ? MouseOverStyle : DefaultStyle;
            Rectangle r = new Rectangle(0, 0, Width - 1, Height - 1);
            e.Graphics.Clear(Parent != null ? Parent.BackColor : BackColor);
            using (GraphicsPath path = Outline(r, RoundedCorners ? Math.Min(8, Height / 4) : 0))
            using (LinearGradientBrush back = new LinearGradientBrush(r, s.BackColor1, s.BackColor2, LinearGradientMode.Vertical))
            using (LinearGradientBrush glow = new LinearGradientBrush(new Rectangle(0, 0, Width, Height / 2 + 1),
                Color.FromArgb(Clamp(s.HightLightOpacity1), s.GlowColor), Color.FromArgb(Clamp(s.HightLightOpacity2), s.GlowColor), LinearGradientMode.Vertical))
            {
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
                e.Graphics.FillPath(back, path);
                e.Graphics.FillRectangle(glow, 1, 1, Width - 2, Height / 2);
                e.Graphics.DrawPath(Pens.DimGray, path);
            }
            TextRenderer.DrawText(e.Graphics, Text, s.Font ?? Font, r, Enabled ? s.TextColor : SystemColors.GrayText,
                TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
            if (ShowFocusCue && Focused) ControlPaint.DrawFocusRectangle(e.Graphics, Rectangle.Inflate(r, -3, -3));
        }

        private static int Clamp(int v) { return Math.Max(0, Math.Min(255, v)); }

        private static GraphicsPath Outline(Rectangle r, int radius)
        {
            GraphicsPath p = new GraphicsPath();
            if (radius <= 0) { p.AddRectangle(r); return p; }
            int d = radius * 2;
            p.AddArc(r.X, r.Y, d, d, 180, 90);
            p.AddArc(r.Right - d, r.Y, d, d, 270, 90);
            p.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90);
            p.AddArc(r.X, r.Bottom - d, d, d, 90, 90);
            p.CloseFigure();
            return p;
        }
    }
}
