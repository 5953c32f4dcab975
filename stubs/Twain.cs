// Stand-in for the TWAIN scanner SDK (namespace Atalasoft.Twain): a virtual flatbed scanner.
// Its bed is an image file named by the environment variable VM_SCANNER_BED; the bed image's own
// dpi gives its size in inches. Acquire crops the bed to the image layout (or frame), in inches,
// and hands the bitmap to the program through Acquisition.ImageAcquired. A device, so a plain
// stand-in: no real TWAIN source is driven.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace Atalasoft.Twain
{
    public enum TwainTransferMethod { TWSX_NATIVE, TWSX_FILE, TWSX_MEMORY }
    public enum SourceImageFormat { Bmp, Tiff, Jpeg }
    public enum UnitType { Inches, Centimeters, Pixels }
    public enum ImagePixelType { BlackAndWhite, Grayscale, Color }
    public enum ImageFilterMode { None, Red, Green, Blue }
    public enum BitDepthReductionMode { Threshold, Halftone, Diffusion }
    // Numbered as the TWAIN session states.
    public enum TwainState { Closed = 3, SourceOpen = 4, Enabled = 5 }
    public enum DeviceState { Closed = 3, Unacquired = 4, Acquiring = 5 }

    public class TwainResolution
    {
        public float X, Y;
        public UnitType Units;
        public TwainResolution(float x, float y, UnitType units) { X = x; Y = y; Units = units; }
    }

    public class TwainImageLayout
    {
        public RectangleF Frame;
        public TwainImageLayout(RectangleF frame) { Frame = frame; }
    }

    public class Identity
    {
        public string ProductName { get; internal set; }
    }

    public class AsynchronousExceptionEventArgs : EventArgs
    {
        public Exception Exception { get; private set; }
        public AsynchronousExceptionEventArgs(Exception ex) { Exception = ex; }
    }

    public class DeviceEventArgs : EventArgs
    {
        public object Event { get; private set; }
        public DeviceEventArgs(object ev) { Event = ev; }
    }

    public class AcquireEventArgs : EventArgs
    {
        public Bitmap Image { get; private set; }
        public AcquireEventArgs(Bitmap image) { Image = image; }
    }

    public class Device : IDisposable
    {
        readonly Acquisition owner;
        internal Device(Acquisition owner, string name) { this.owner = owner; Identity = new Identity { ProductName = name }; State = DeviceState.Closed; }

        public Identity Identity { get; private set; }
        public DeviceState State { get; private set; }
        public TwainTransferMethod TransferMethod { get; set; }
        public SourceImageFormat FileFormat { get; set; }
        public bool AutoBrightness { get; set; }
        public bool AutomaticDeskew { get; set; }
        public bool AutomaticRotate { get; set; }
        /// <summary>
        /// Resolution, PixelType, Contrast, Brightness, Gamma, Rotation and the other capability
        /// settings are only stored here: Acquire always returns the cropped bed at the bed's own
        /// dpi as a 32-bit colour bitmap, where a TWAIN source would apply them.
        /// </summary>
        public TwainResolution Resolution { get; set; }
        public int Contrast { get; set; }
        public int Brightness { get; set; }
        public double Rotation { get; set; }
        public double Gamma { get; set; }
        public ImagePixelType PixelType { get; set; }
        public ImageFilterMode Filter { get; set; }
        public bool AutomaticBorderDetection { get; set; }
        public BitDepthReductionMode BitDepthReduction { get; set; }
        public UnitType Units { get; set; }
        public RectangleF Frame { get; set; }
        public TwainImageLayout ImageLayout { get; set; }
        public bool HideInterface { get; set; }
        public bool ModalAcquire { get; set; }

        static string BedFile { get { return Environment.GetEnvironmentVariable("VM_SCANNER_BED"); } }

        static Bitmap LoadBed()
        {
            string file = BedFile;
            if (string.IsNullOrEmpty(file) || !System.IO.File.Exists(file))
                throw new InvalidOperationException("The scanner bed image (VM_SCANNER_BED) was not found.");
            using (var img = Image.FromFile(file)) return new Bitmap(img) { Tag = (float)Math.Round(img.HorizontalResolution) };
        }

        static SizeF BedInches()
        {
            using (var bed = LoadBed()) return new SizeF(bed.Width / (float)bed.Tag, bed.Height / (float)bed.Tag);
        }

        public float PhysicalWidth { get { return BedInches().Width; } }
        public float PhysicalHeight { get { return BedInches().Height; } }

        public void Open() { LoadBed().Dispose(); State = DeviceState.Unacquired; }
        public void Close() { State = DeviceState.Closed; }
        public void Dispose() { Close(); }

        public void Acquire()
        {
            if (State == DeviceState.Closed) throw new InvalidOperationException("The device is not open.");
            State = DeviceState.Acquiring;
            Bitmap image;
            using (var bed = LoadBed())
            {
                float dpi = (float)bed.Tag;
                RectangleF inches = ImageLayout != null ? ImageLayout.Frame : Frame;
                var crop = Rectangle.Round(new RectangleF(inches.X * dpi, inches.Y * dpi, inches.Width * dpi, inches.Height * dpi));
                crop.Intersect(new Rectangle(0, 0, bed.Width, bed.Height));
                if (crop.Width <= 0 || crop.Height <= 0) crop = new Rectangle(0, 0, bed.Width, bed.Height);
                image = new Bitmap(crop.Width, crop.Height);
                image.SetResolution(dpi, dpi);
                using (var g = Graphics.FromImage(image))
                    g.DrawImage(bed, new Rectangle(0, 0, crop.Width, crop.Height), crop, GraphicsUnit.Pixel);
            }
            Action deliver = () => { State = DeviceState.Unacquired; owner.OnImageAcquired(new AcquireEventArgs(image)); };
            if (ModalAcquire) { deliver(); return; }
            // Delivered later by the calling thread's message loop, as a modeless acquire is.
            var later = new System.Windows.Forms.Timer { Interval = 1 };
            later.Tick += (sender, e) => { later.Dispose(); deliver(); };
            later.Start();
        }
    }

    public class DeviceCollection : IEnumerable<Device>
    {
        readonly List<Device> devices = new List<Device>();
        /// <summary>
        /// Exactly one device, the virtual flatbed, is listed in this stub, whereas the library
        /// lists each TWAIN source installed on the system.
        /// </summary>
        internal DeviceCollection(Acquisition owner) { devices.Add(new Device(owner, "Virtual Flatbed Scanner")); }
        public int Count { get { return devices.Count; } }
        public Device Default { get { return devices[0]; } }
        public Device GetDevice(string name) { return devices.Find(d => d.Identity.ProductName == name); }
        public IEnumerator<Device> GetEnumerator() { return devices.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class Acquisition : Component
    {
        public Acquisition() { Devices = new DeviceCollection(this); }
        public Acquisition(IContainer container) : this() { container.Add(this); }

        /// <summary>
        /// Always true in this stub, whereas the library reports whether a TWAIN source manager is
        /// installed on the machine.
        /// </summary>
        public bool SystemHasTwain { get { return true; } }
        public DeviceCollection Devices { get; private set; }

        public event EventHandler<AsynchronousExceptionEventArgs> AsynchronousException;
        /// <summary>
        /// Never raised in this stub, unlike the library, which raises it for events that the
        /// device reports.
        /// </summary>
        public event EventHandler<DeviceEventArgs> DeviceEvent;
        public event EventHandler<AcquireEventArgs> ImageAcquired;

        internal void OnImageAcquired(AcquireEventArgs e)
        {
            try { if (ImageAcquired != null) ImageAcquired(this, e); }
            catch (Exception ex) { if (AsynchronousException != null) AsynchronousException(this, new AsynchronousExceptionEventArgs(ex)); else throw; }
        }

    }
}
