// Stand-in for the outside image-viewer control library PVLibs, which no package registry serves:
// only the members that EasyView calls, written from its callers. The viewer paints its own copy of
// the image at ScaleSize, centred in the control.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PVLibs
{
    /// <summary>
    /// How the viewer fits the image.
    /// </summary>
    public enum DisplayMode
    {
        NoStretch = 0       // the image at its own size, scale 1
    }

    /// <summary>
    /// A control that shows an image at a scale.
    /// </summary>
    public class ImageViewer : Control
    {
        private Image m_Image;
        private DisplayMode m_DisplayMode = DisplayMode.NoStretch;
        private SizeF m_ScaleSize = new SizeF(1, 1);

        public ImageViewer()
        {
            this.DoubleBuffered = true;
        }

        /// <summary>
        /// The image shown; the viewer keeps a copy, so the caller may dispose what it assigns.
        /// </summary>
        public Image Image
        {
            get { return m_Image; }
            set
            {
                if (m_Image != null)
                {
                    m_Image.Dispose();
                }
                m_Image = value == null ? null : new Bitmap(value);
                this.Invalidate();
            }
        }

        public DisplayMode DisplayMode
        {
            get { return m_DisplayMode; }
            set
            {
                m_DisplayMode = value;
                m_ScaleSize = new SizeF(1, 1);
                this.Invalidate();
            }
        }

        public SizeF ScaleSize
        {
            get { return m_ScaleSize; }
        }

        public void Zoom(float scale)
        {
            m_ScaleSize = new SizeF(scale, scale);
            this.Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (m_Image == null)
            {
                return;
            }
            float w = m_Image.Width * m_ScaleSize.Width;
            float h = m_Image.Height * m_ScaleSize.Height;
            e.Graphics.DrawImage(m_Image, Math.Max(0, (ClientSize.Width - w) / 2), Math.Max(0, (ClientSize.Height - h) / 2), w, h);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && m_Image != null)
            {
                m_Image.Dispose();
                m_Image = null;
            }
            base.Dispose(disposing);
        }
    }
}
