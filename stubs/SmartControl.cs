// Stand-in for the smart-control video engine (the AxMVSmartControl ActiveX control and its
// MVSmartControl, MVZoom and MVLinFilter filter-graph interfaces). An engine, so a plain stand-in:
// a Control that holds the named filters "FileSource", "Decoder", "MV Zoom" and "MV Linear Filter",
// shows the file source image inside the zoom area, raises OnOutputPinConnectedVB, Started and
// Stopped as the graph starts and stops, and runs the decoder over the image when it starts.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Threading;
using System.Windows.Forms;

namespace MVSmartControl
{
    public enum IMVSCFGState { IMVSCFGS_STOPPED = 0, IMVSCFGS_PAUSED = 1, IMVSCFGS_RUNNING = 2 }

    public interface IMVSCFilterGraph
    {
        object GetFilter(string label);
        IMVSCFGState State { get; }
        void Start();
        void Stop();
    }

    public interface IMVSCFilterGraph2
    {
        object GetFilter(string label);
    }

    public interface IMVSCFullScreen
    {
        bool FullScreen { get; set; }
    }
}

namespace MVZoom
{
    public enum mvInterpolationType { mvInterpolationNearest, mvInterpolationLinear, mvInterpolationBicubic, mvInterpolationLanczos }
    public enum MVZoomInterpolations { MVZoomInterpNearest, MVZoomInterpLinear, MVZoomInterpBicubic, MVZoomInterpLanczos }

    public interface IMVZoom
    {
        void GetZoomArea(out int x, out int y, out int width, out int height);
        void PutZoomArea(int x, int y, int width, int height);
        MVZoomInterpolations Interpolation { get; set; }
    }
}

namespace MVLinFilter
{
    public enum IMVLinFilterType { MVLFT_None, MVLFT_Custom, MVLFT_Reserved }

    public interface IMVLinFilter
    {
        IMVLinFilterType FilterType { get; set; }
    }
}

namespace AxMVSmartControl
{
    using MVImageFileSource;
    using MVSmartControl;

    public class _IMVSmartControlEvents_OnOutputPinConnectedVBEvent : EventArgs
    {
        public string filterLabel;
        public _IMVSmartControlEvents_OnOutputPinConnectedVBEvent(string label) { filterLabel = label; }
    }

    public class _IMVSmartControlEvents_OnVideoWindowKeyEvent : EventArgs
    {
    }

    // The image file source filter: holds the image file that the graph shows and decodes.
    internal class FileSourceFilter : CMVImageFileSource
    {
        string file;
        internal Bitmap Image;
        internal event Action ImageChanged;

        public string ImageFile
        {
            get { return file; }
            set
            {
                file = value;
                Bitmap old = Image;
                Image = null;
                if (!string.IsNullOrEmpty(value))
                    using (var loaded = System.Drawing.Image.FromFile(value.Replace('\\', System.IO.Path.DirectorySeparatorChar))) Image = new Bitmap(loaded);
                if (old != null) old.Dispose();
                if (ImageChanged != null) ImageChanged();
            }
        }

        public void GetBitmapVB(out Array byData, out int pWidth, out int pHeight, out int pBitsPerPixel)
        {
            Bitmap image = Image;
            if (image == null) { byData = new byte[0]; pWidth = pHeight = pBitsPerPixel = 0; return; }
            byte[] data = SteribarDecoder.CSteribarDecoder.Luminance(image);
            byData = data; pWidth = image.Width; pHeight = image.Height; pBitsPerPixel = 8;
        }

        public int StreamImage { get; set; }
        public double FrameRate { get; set; }
        public void GetBitmap(int cMax, out byte pbyBitmap) { throw new NotSupportedException(); }
        public void PutBitmap(int cMax, ref byte pbyBitmap) { throw new NotSupportedException(); }
        public void PutBitmapVB(ref Array byData, int Width, int Height, int BitsPerPixel) { throw new NotSupportedException(); }
        public event IMVFilterEvents_MVFilterMessageEventHandler MVFilterMessage { add { } remove { } }
    }

    internal class ZoomFilter : MVZoom.IMVZoom
    {
        internal Rectangle Area;
        public void GetZoomArea(out int x, out int y, out int width, out int height) { x = Area.X; y = Area.Y; width = Area.Width; height = Area.Height; }
        public void PutZoomArea(int x, int y, int width, int height) { Area = new Rectangle(x, y, width, height); }
        public MVZoom.MVZoomInterpolations Interpolation { get; set; }
    }

    internal class LinearFilter : MVLinFilter.IMVLinFilter
    {
        /// <summary>
        /// The filter type is only stored in this stub: no linear filtering is applied to the image
        /// that is shown or decoded.
        /// </summary>
        public MVLinFilter.IMVLinFilterType FilterType { get; set; }
    }

    internal class FilterGraph : IMVSCFilterGraph, IMVSCFilterGraph2, IMVSCFullScreen
    {
        readonly AxMVSmartControl control;
        internal readonly FileSourceFilter FileSource = new FileSourceFilter();
        internal readonly ZoomFilter Zoom = new ZoomFilter();
        readonly LinearFilter linear = new LinearFilter();
        readonly SteribarDecoder.CSteribarDecoder decoder = new SteribarDecoder.CSteribarDecoder();
        DockStyle normalDock;
        Control normalParent;
        bool fullScreen;

        internal FilterGraph(AxMVSmartControl control)
        {
            this.control = control;
            FileSource.ImageChanged += () =>
            {
                Bitmap image = FileSource.Image;
                Zoom.Area = image == null ? Rectangle.Empty : new Rectangle(0, 0, image.Width, image.Height);
                control.Invalidate();
            };
        }

        public IMVSCFGState State { get; private set; }

        public object GetFilter(string label)
        {
            switch (label)
            {
                case "FileSource": return FileSource;
                case "Decoder": return decoder;
                case "MV Zoom": return Zoom;
                case "MV Linear Filter": return linear;
                default: return null;
            }
        }

        public void Start()
        {
            if (State == IMVSCFGState.IMVSCFGS_RUNNING) return;
            control.RaiseOutputPinConnected("FileSource");
            control.RaiseOutputPinConnected("MV Zoom");
            State = IMVSCFGState.IMVSCFGS_RUNNING;
            control.RaiseStarted();
            control.Invalidate();
            Bitmap image = FileSource.Image == null ? null : (Bitmap)FileSource.Image.Clone();
            Rectangle area = Zoom.Area;
            InterpolationMode interpolation = Zoom.Interpolation == MVZoom.MVZoomInterpolations.MVZoomInterpNearest ? InterpolationMode.NearestNeighbor
                : Zoom.Interpolation == MVZoom.MVZoomInterpolations.MVZoomInterpLinear ? InterpolationMode.Bilinear : InterpolationMode.HighQualityBicubic;
            // The decoder runs once per Start, on a thread-pool thread, over a copy of the still
            // image and the zoom area taken at this moment, so a later change to either is decoded
            // only after the graph is stopped and started again.
            if (image != null) ThreadPool.QueueUserWorkItem(_ => { using (image) decoder.Run(image, area, interpolation); });
        }

        public void Stop()
        {
            if (State == IMVSCFGState.IMVSCFGS_STOPPED) return;
            State = IMVSCFGState.IMVSCFGS_STOPPED;
            control.RaiseStopped();
        }

        public bool FullScreen
        {
            get { return fullScreen; }
            set
            {
                if (value == fullScreen) return;
                fullScreen = value;
                if (value)
                {
                    normalParent = control.Parent;
                    normalDock = control.Dock;
                    Form form = control.FindForm();
                    if (form != null) control.Parent = form;
                    control.Dock = DockStyle.Fill;
                    control.BringToFront();
                }
                else
                {
                    if (normalParent != null) control.Parent = normalParent;
                    control.Dock = normalDock;
                }
            }
        }
    }

    public class AxMVSmartControl : Control
    {
        readonly FilterGraph graph;

        public AxMVSmartControl()
        {
            graph = new FilterGraph(this);
            DoubleBuffered = true;
            BackColor = Color.Black;
        }

        public object GetOcx() { return graph; }

        public event EventHandler<_IMVSmartControlEvents_OnOutputPinConnectedVBEvent> OnOutputPinConnectedVB;
        public event EventHandler<_IMVSmartControlEvents_OnVideoWindowKeyEvent> OnVideoWindowKey;
        public event EventHandler Started;
        public event EventHandler Stopped;

        internal void RaiseOutputPinConnected(string label) { if (OnOutputPinConnectedVB != null) OnOutputPinConnectedVB(this, new _IMVSmartControlEvents_OnOutputPinConnectedVBEvent(label)); }
        internal void RaiseStarted() { if (Started != null) Started(this, EventArgs.Empty); }
        internal void RaiseStopped() { if (Stopped != null) Stopped(this, EventArgs.Empty); }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (OnVideoWindowKey != null) OnVideoWindowKey(this, new _IMVSmartControlEvents_OnVideoWindowKeyEvent());
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Bitmap image = graph.FileSource.Image;
            Rectangle area = graph.Zoom.Area;
            if (image == null || area.Width <= 0 || area.Height <= 0) return;
            float scale = Math.Min(ClientSize.Width / (float)area.Width, ClientSize.Height / (float)area.Height);
            var target = new RectangleF((ClientSize.Width - area.Width * scale) / 2, (ClientSize.Height - area.Height * scale) / 2, area.Width * scale, area.Height * scale);
            // Painting uses the Graphics default interpolation, and Zoom.Interpolation only
            // affects the decoder's zoomed copy in Start.
            e.Graphics.DrawImage(image, target, area, GraphicsUnit.Pixel);
        }
    }
}
