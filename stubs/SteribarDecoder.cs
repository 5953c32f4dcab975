// Stand-in for the Steribar decoder filter's COM interop (namespace SteribarDecoder). The decoding
// itself is real and handed on to ZXing.Net: the Steribar 36F / 48F tube codes are read as the
// DataMatrix codes they are here. ZXing finds one code per image, so the rack is decoded cell by
// cell: the rows and columns come from the spacing of the dark code blocks, each cell that holds a
// mark is decoded and reported to the callback (grid position, code, dimension, then background
// contrast); an empty cell is not reported and a mark that cannot be read is reported with an
// empty code. A zoom area smaller than half the image is zoomed and decoded as one tube. The
// spacing needs two blocks along a side: an image with a single block is read as one cell.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using ZXing;
using ZXing.Common;

namespace SteribarDecoder
{
    public enum SymbolType { Symbol36F, Symbol48F, SymbolDataMatrix, SymbolQRCode }

    public interface ISteribarDecoderCallback2
    {
        void SetCode(string bstrCode);
        void SetCodeDimension(int iX, int iY);
        void SetCodeRectangle(int iX1, int iY1, int iX2, int iY2, int iX3, int iY3, int iX4, int iY4);
        void SetCodeSubType(int iSubType);
        void SetCodeType(int iType);
        void SetDecodingTime(int iTime);
        void SetGridPosition(int iX, int iY);
        void SetNumOfCodes(int iFramenumber, int iNumOfCodes);
        void SetNumOfReedSolomons(int iNumOfReedSolomons);
        void SetPatternQuality(int iQuality);
        void SetRejectionReason(int iRejectionReason);
        void SetResult(bool bResult);
    }

    public interface ISteribarDecoderCallback3 : ISteribarDecoderCallback2
    {
        new void SetCode(string bstrCode);
        new void SetCodeDimension(int iX, int iY);
        new void SetCodeRectangle(int iX1, int iY1, int iX2, int iY2, int iX3, int iY3, int iX4, int iY4);
        new void SetCodeSubType(int iSubType);
        new void SetCodeType(int iType);
        new void SetDecodingTime(int iTime);
        new void SetGridPosition(int iX, int iY);
        new void SetNumOfCodes(int iFramenumber, int iNumOfCodes);
        new void SetNumOfReedSolomons(int iNumOfReedSolomons);
        new void SetPatternQuality(int iQuality);
        new void SetRejectionReason(int iRejectionReason);
        new void SetResult(bool bResult);
        void SetAxialNonUniformity(double dNonUniformity);
        void SetBackgroundContrast(double dContrast);
        void SetCodeContrast(double dContrast);
        void SetCodeRegionMean(double dMean);
        void SetEx2Support(bool bSupported);
        void SetPrintGrowth(double dHorizontal, double dVertical);
    }

    public class CSteribarDecoder
    {
        const int Dark = 128;
        readonly HashSet<SymbolType> enabled = new HashSet<SymbolType>();
        ISteribarDecoderCallback3 callback;

        public void Enable(SymbolType symbol, bool enable)
        {
            if (enable) enabled.Add(symbol); else enabled.Remove(symbol);
        }

        public void SetInterface(object callbackObject) { callback = (ISteribarDecoderCallback3)callbackObject; }

        // Gray levels of an image, row by row.
        public static byte[] Luminance(Bitmap image)
        {
            var rect = new Rectangle(0, 0, image.Width, image.Height);
            BitmapData data = image.LockBits(rect, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
            var argb = new int[image.Width * image.Height];
            Marshal.Copy(data.Scan0, argb, 0, argb.Length);
            image.UnlockBits(data);
            var gray = new byte[argb.Length];
            for (int i = 0; i < argb.Length; i++)
            {
                int p = argb[i];
                gray[i] = (byte)((((p >> 16) & 255) * 299 + ((p >> 8) & 255) * 587 + (p & 255) * 114) / 1000);
            }
            return gray;
        }

        // Runs of lines (columns when byColumn) that hold dark pixels inside the area: [start, end).
        static List<int[]> Bands(byte[] gray, int width, Rectangle area, bool byColumn)
        {
            var bands = new List<int[]>();
            int outer = byColumn ? area.Width : area.Height, inner = byColumn ? area.Height : area.Width;
            int start = -1;
            for (int a = 0; a <= outer; a++)
            {
                int count = 0;
                for (int b = 0; a < outer && b < inner; b++)
                {
                    int x = area.X + (byColumn ? a : b), y = area.Y + (byColumn ? b : a);
                    if (gray[y * width + x] < Dark) count++;
                }
                if (count > 1 && start < 0) start = a;
                else if (count <= 1 && start >= 0) { bands.Add(new[] { start, a }); start = -1; }
            }
            return bands;
        }

        // Number of cells along a side: the side length over the smallest spacing of the blocks.
        static int Cells(List<int[]> bands, int length)
        {
            if (bands.Count < 2) return 1;
            double pitch = double.MaxValue;
            for (int i = 1; i < bands.Count; i++)
                pitch = Math.Min(pitch, (bands[i][0] + bands[i][1] - bands[i - 1][0] - bands[i - 1][1]) / 2.0);
            return Math.Max(bands.Count, (int)Math.Round(length / pitch));
        }

        // Decodes the image. A zoom area of at least half the image leaves the whole rack to be
        // decoded; a smaller one is zoomed, as the zoom filter shows it, up to the image's size (four times
        // at most, by a whole factor) and
        // decoded as one tube.
        public void Run(Bitmap image, Rectangle zoomArea, InterpolationMode interpolation)
        {
            ISteribarDecoderCallback3 target = callback;
            if (target == null) return;
            var whole = new Rectangle(0, 0, image.Width, image.Height);
            zoomArea.Intersect(whole);
            if (zoomArea.Width > 0 && zoomArea.Height > 0 && (zoomArea.Width * 2 < image.Width || zoomArea.Height * 2 < image.Height))
            {
                float scale = (float)Math.Max(1, Math.Floor(Math.Min(4, Math.Min(image.Width / (float)zoomArea.Width, image.Height / (float)zoomArea.Height))));
                using (var zoomed = new Bitmap((int)(zoomArea.Width * scale), (int)(zoomArea.Height * scale)))
                {
                    using (var g = Graphics.FromImage(zoomed))
                    {
                        g.InterpolationMode = interpolation;
                        g.DrawImage(image, new Rectangle(0, 0, zoomed.Width, zoomed.Height), zoomArea, GraphicsUnit.Pixel);
                    }
                    byte[] zoomedGray = Luminance(zoomed);
                    var all = new Rectangle(0, 0, zoomed.Width, zoomed.Height);
                    if (Bands(zoomedGray, zoomed.Width, all, true).Count > 0) Report(target, zoomedGray, zoomed.Width, all, 0, 0);
                }
                return;
            }
            byte[] gray = Luminance(image);
            int width = image.Width;
            int cols = Cells(Bands(gray, width, whole, true), whole.Width);
            int rows = Cells(Bands(gray, width, whole, false), whole.Height);
            for (int c = 0; c < cols; c++)
                for (int r = 0; r < rows; r++)
                {
                    var cell = Rectangle.FromLTRB(c * whole.Width / cols, r * whole.Height / rows, (c + 1) * whole.Width / cols, (r + 1) * whole.Height / rows);
                    if (Bands(gray, width, cell, true).Count > 0) Report(target, gray, width, cell, c, r);
                }
        }

        void Report(ISteribarDecoderCallback3 target, byte[] gray, int width, Rectangle cell, int col, int row)
        {
            var pixels = new byte[cell.Width * cell.Height];
            long darkSum = 0, lightSum = 0; int darkCount = 0;
            for (int y = 0; y < cell.Height; y++)
                for (int x = 0; x < cell.Width; x++)
                {
                    byte v = gray[(cell.Y + y) * width + cell.X + x];
                    pixels[y * cell.Width + x] = v;
                    if (v < Dark) { darkSum += v; darkCount++; } else lightSum += v;
                }
            var formats = new List<BarcodeFormat>();
            if (enabled.Contains(SymbolType.Symbol36F) || enabled.Contains(SymbolType.Symbol48F) || enabled.Contains(SymbolType.SymbolDataMatrix)) formats.Add(BarcodeFormat.DATA_MATRIX);
            if (enabled.Contains(SymbolType.SymbolQRCode)) formats.Add(BarcodeFormat.QR_CODE);
            Result result = null;
            if (formats.Count > 0)
            {
                var source = new RGBLuminanceSource(pixels, cell.Width, cell.Height, RGBLuminanceSource.BitmapFormat.Gray8);
                var reader = new MultiFormatReader();
                var hints = new Dictionary<DecodeHintType, object> { { DecodeHintType.POSSIBLE_FORMATS, formats }, { DecodeHintType.TRY_HARDER, true } };
                try { result = reader.decode(new BinaryBitmap(new HybridBinarizer(source)), hints); } catch (ReaderException) { }
            }
            int lightCount = pixels.Length - darkCount;
            double contrast = darkCount == 0 || lightCount == 0 ? 0 : (lightSum / (double)lightCount - darkSum / (double)darkCount) / 255.0;
            target.SetGridPosition(col, row);
            target.SetCode(result == null ? string.Empty : result.Text);
            int dimension = result == null ? 0 : Dimension(pixels, cell.Width);
            target.SetCodeDimension(dimension, dimension);
            target.SetBackgroundContrast(contrast);
        }

        // Modules along one side of a DataMatrix code: its top edge alternates dark and light
        // modules, so the side is twice the number of dark runs along the code's top row.
        static int Dimension(byte[] pixels, int width)
        {
            int top = -1;
            for (int i = 0; i < pixels.Length && top < 0; i++) if (pixels[i] < Dark) top = i / width;
            if (top < 0 || (top + 1) * width >= pixels.Length) return 0;
            int runs = 0;
            for (int x = 0; x < width; x++)
                if (pixels[(top + 1) * width + x] < Dark && (x == 0 || pixels[(top + 1) * width + x - 1] >= Dark)) runs++;
            return runs * 2;
        }
    }
}
