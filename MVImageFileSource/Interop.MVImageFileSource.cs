/*
 * Declares the managed view of a COM image source component: a creatable class, its versioned
 * interfaces, an event source, and the bitmap structures and event numbers that go with them.
 * Callers create the object through CMVImageFileSource and reach the same native object through
 * IMVImageFileSource, IMVImageFileSource2 or IMVImageFileSource3. Pixel data crosses the boundary
 * either as a byte reference paired with an int, or as a System.Array with width, height and bits
 * per pixel. Notifications travel from the native object through the IMVFilterEvents source
 * interface into IMVFilterEvents_SinkHelper, which forwards each integer message to a managed
 * delegate.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace MVImageFileSource
{

    /// <summary>
    /// The runtime forwards every extern member here to the underlying COM object, so this class
    /// holds no managed state. The ComSourceInterfaces string lists source interface names
    /// separated by nulls and ends with a double null.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("8D72FF51-170D-4C0D-8720-12913DB0B227")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComSourceInterfaces("MVImageFileSource.IMVFilterEvents\0\0")]
    [ComImport]
    public class CMVImageFileSourceClass : IMVImageFileSource, CMVImageFileSource, IMVFilterEvents_Event, IMVImageFileSource2, IMVImageFileSource3
    {
        /// <summary>
        /// An out byte marshals as a pointer to a single byte, so to pass a buffer the caller hands
        /// over the first element of an array, and cMax travels with it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void GetBitmap([In] int cMax, out byte pbyBitmap);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void PutBitmap([In] int cMax, [In] ref byte pbyBitmap);
        /// <summary>
        /// IMVImageFileSource2 redeclares these members with new, so each interface version needs
        /// its own explicit implementation bound to its own slot.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        extern void IMVImageFileSource2.GetBitmap([In] int cMax, out byte pbyBitmap);
        [MethodImpl(MethodImplOptions.InternalCall)]
        extern void IMVImageFileSource2.PutBitmap([In] int cMax, [In] ref byte pbyBitmap);
        /// <summary>
        /// The string is converted to and from a BSTR in both directions.
        /// </summary>
        extern string IMVImageFileSource2.ImageFile
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        extern int IMVImageFileSource2.StreamImage
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }
        extern double IMVImageFileSource2.FrameRate
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void PutBitmapVB([In] ref Array byData, [In] int Width, [In] int Height, [In] int BitsPerPixel);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void GetBitmapVB(out Array byData, out int pWidth, out int pHeight, out int pBitsPerPixel);
        [MethodImpl(MethodImplOptions.InternalCall)]
        extern void IMVImageFileSource3.GetBitmap([In] int cMax, out byte pbyBitmap);
        [MethodImpl(MethodImplOptions.InternalCall)]
        extern void IMVImageFileSource3.PutBitmap([In] int cMax, [In] ref byte pbyBitmap);
        extern string IMVImageFileSource3.ImageFile
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        extern int IMVImageFileSource3.StreamImage
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }
        extern double IMVImageFileSource3.FrameRate
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }
        [MethodImpl(MethodImplOptions.InternalCall)]
        extern void IMVImageFileSource3.PutBitmapVB([In] ref Array byData, [In] int Width, [In] int Height, [In] int BitsPerPixel);
        [MethodImpl(MethodImplOptions.InternalCall)]
        extern void IMVImageFileSource3.GetBitmapVB(out Array byData, out int pWidth, out int pHeight, out int pBitsPerPixel);
        /// <summary>
        /// Adding or removing a handler is left to the runtime, which connects through the
        /// IMVFilterEvents source interface named in the class attributes.
        /// </summary>
        public virtual extern event IMVFilterEvents_MVFilterMessageEventHandler MVFilterMessage;
    }

    /// <summary>
    /// The CoClass attribute makes new CMVImageFileSource() create CMVImageFileSourceClass. This
    /// interface has the same GUID as IMVImageFileSource3, so querying the object for either one
    /// returns the same interface.
    /// </summary>
    [Guid("4AB392F4-6DF0-4358-9DAF-A6EEC444EEEB")]
    [CoClass(typeof(CMVImageFileSourceClass))]
    [ComImport]
    public interface CMVImageFileSource : IMVImageFileSource3, IMVFilterEvents_Event
    {
    }

    /// <summary>
    /// Exists only for managed callers, where it exposes the outgoing IMVFilterEvents method as an
    /// ordinary .NET event; it is hidden from COM.
    /// </summary>
    [ComVisible(false)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IMVFilterEvents_Event
    {
        event IMVFilterEvents_MVFilterMessageEventHandler MVFilterMessage;
    }

    /// <summary>
    /// The native object calls this on a subscriber. The message arrives as a plain int, and
    /// nothing in this file ties it to _MV_COM_EVENTS, so any cast to that enum is up to the
    /// handler.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FOleAutomation)]
    [Guid("9C33ECD8-33C1-4A37-9076-AAD099F7778B")]
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVFilterEvents
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        void MVFilterMessage([In] int iMessage);
    }

    [Guid("3D20EE29-5605-4FDD-B5AF-5BDBB60DC5C2")]
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVAbout
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetAboutData(out byte pbyAboutData);
    }

    /// <summary>
    /// Layout with Pack = 4: the 40-byte header, then 256 four-byte color entries (1024 bytes),
    /// then the data pointer at offset 1064, giving 1068 bytes with a 4-byte pointer and 1072 with
    /// an 8-byte one.
    /// </summary>
    [ComConversionLoss]
    [StructLayout(LayoutKind.Sequential, Pack = 4)]
    public struct _MV_BITMAP
    {
        public _MV_BITMAP_HEADER MV_BM_Header;
        /// <summary>
        /// Marshaled inline as exactly 256 entries. A managed array of a different length does not
        /// match the declared size and fails to marshal.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, ArraySubType = (UnmanagedType)80, SizeConst = 256)]
        public _MV_RGB_VALUE[] MV_BM_ColorTable;
        /// <summary>
        /// Only the pointer value is marshaled; the pixel bytes it points to are not copied with
        /// the struct.
        /// </summary>
        [ComConversionLoss]
        public IntPtr MV_BM_Data;
    }

    /// <summary>
    /// Fields follow the Windows BITMAPINFOHEADER order and sizes, 40 bytes in total. The 256-entry
    /// color table beside it covers the largest palette an 8-bit image can use.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4)]
    public struct _MV_BITMAP_HEADER
    {
        public uint biSize;
        public int biWidth;
        public int biHeight;
        public ushort biPlanes;
        public ushort biBitCount;
        public uint biCompression;
        public uint biSizeImage;
        public int biXPelsPerMeter;
        public int biYPelsPerMeter;
        public uint biClrUsed;
        public uint biClrImportant;
    }

    /// <summary>
    /// Values start at zero and rise by one in declaration order, so MV_ALGORITHM_START_EVENT is 0,
    /// MV_IMAGE_CAPTURE_START_EVENT is 2 and MV_JINGLE_DETECTED is 57. Inserting or reordering a
    /// member shifts every later value.
    /// </summary>
    public enum _MV_COM_EVENTS
    {
        MV_ALGORITHM_START_EVENT,
        MV_ALGORITHM_END_EVENT,
        MV_IMAGE_CAPTURE_START_EVENT,
        MV_IMAGE_CAPTURE_END_EVENT,
        MV_IO_DATA_RECEIVE_EVENT,
        MV_CALIBRATION_VALID_IMAGE_EVENT,
        MV_CALIBRATION_FINISHED_EVENT,
        MV_START_RECORDING_EVENT,
        MV_STOP_RECORDING_EVENT,
        MV_CANT_OPEN_COM_PORT_EVENT,
        MV_CANT_WRITE_TO_COM_PORT_EVENT,
        MV_CANT_READ_FROM_COM_PORT_EVENT,
        MV_CANT_GET_EVENT_FROM_COM_PORT_EVENT,
        MV_PLAYLIST_ADD_ITEM_EVENT,
        MV_PLAYLIST_REMOVE_ITEM_EVENT,
        MV_PLAYLIST_NEW_CURRENT_ITEM_EVENT,
        MV_PLAYLIST_ITEM_CHANGED_EVENT,
        MV_MOTION_START_EVENT,
        MV_MOTION_END_EVENT,
        MV_RECORD_START_EVENT,
        MV_RECORD_END_EVENT,
        MV_WATCHDOG_RELEASE_EVENT,
        MV_WATCHDOG_FINISHED_EVENT,
        MV_FILEWRITER_NEXT_FILE_EVENT,
        MV_FILEWRITER_INVALID_OUTPUT_PATH_EVENT,
        MV_FILEWRITER_INVALID_VIDEO_ENCODER_EVENT,
        MV_FILEWRITER_INVALID_AUDIO_ENCODER_EVENT,
        MV_FILEWRITER_LOW_DISKSPACE_EVENT,
        MV_RXTXCONNECTION_ON_EVENT,
        MV_RXTXCONNECTION_OFF_EVENT,
        MV_IP_CAMERA_RECONNECT_EVENT,
        MV_IP_CAMERA_INITIALIZED_EVENT,
        MV_TICKER_TEXT_COMPLETE,
        MV_IP_CAMERA_GIO_START_EVENT,
        MV_IP_CAMERA_GIO_END_EVENT,
        MV_IP_CAMERA_VIDEO_LOST_EVENT,
        MV_BUFFER_ACCESS_BUFFERS_AVAILABLE,
        MV_BUFFER_ACCESS_BUFFERS_UNAVAILABLE,
        MV_SERIOUS_NETWORK_ERROR,
        MV_STREAM_CORRELATION_VIDEO_EVENT,
        MV_STREAM_CORRELATION_AUDIO_EVENT,
        MV_END_OF_FILE_EVENT,
        MV_OPEN_FILE_FINISHED_EVENT,
        MV_NETWORK_SENDER_STARTED,
        MV_NETWORK_SENDER_PAUSED,
        MV_NETWORK_SENDER_STOPPED,
        MV_NETWORK_SENDER_EXITED,
        MV_NETWORK_RECEIVER_LOST_PACKET,
        MV_NETWORK_RECEIVER_LOST_SAMPLE,
        MV_NETWORK_CONNECTED,
        MV_NETWORK_DISCONNECTED,
        MV_NO_MOTION_DETECTED,
        MV_IMAGE_SEQUENCE_START,
        MV_IMAGE_SEQUENCE_END,
        MV_IMAGE_SEQUENCE_ERROR_NO_IMAGE,
        MV_VIDEOOVERLAY_START_AUTOPAUSE,
        MV_VIDEOOVERLAY_RESUME_AUTOPAUSE,
        MV_JINGLE_DETECTED
    }

    /// <summary>
    /// Calls go through vtable slots in declaration order, not through the DispId values, so
    /// members must not be reordered or removed.
    /// </summary>
    [Guid("A60D8C9D-A16B-4E80-BB7B-252CEA4B7B70")]
    [ComImport]
    [ComConversionLoss]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVFilterInfo
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetNumOfInPins();
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetNumOfOutPins();
        [DispId(1610678274)]
        int SelectedInfoPin
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }
        [DispId(1610678276)]
        int InfoPinDirection
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetImageInfo(out int piWidth, out int piHeight, out int piChannel);
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetImageWidth();
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetImageHeight();
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetNumOfChannels();
        /// <summary>
        /// Both return raw pointers; nothing is marshaled from what they point to.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        IntPtr GetSymbol16();
        [MethodImpl(MethodImplOptions.InternalCall)]
        IntPtr GetSymbol32();
    }

    /// <summary>
    /// The base version: only the raw byte-buffer get and put.
    /// </summary>
    [Guid("2D05B9B6-73FE-4E35-8EFA-23F7035866A6")]
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVImageFileSource
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetBitmap([In] int cMax, out byte pbyBitmap);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PutBitmap([In] int cMax, [In] ref byte pbyBitmap);
    }

    /// <summary>
    /// Base members are repeated with new because COM interop lays out a derived interface's vtable
    /// only from the members it declares itself. Without them, ImageFile and the rest would land in
    /// the wrong slots.
    /// </summary>
    [Guid("0D4CDF90-CD44-4621-885B-2F80AFADEC3C")]
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVImageFileSource2 : IMVImageFileSource
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void GetBitmap([In] int cMax, out byte pbyBitmap);
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void PutBitmap([In] int cMax, [In] ref byte pbyBitmap);
        [DispId(1610678274)]
        string ImageFile
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        [DispId(1610678276)]
        int StreamImage
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }
        [DispId(1610678278)]
        double FrameRate
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PutBitmapVB([In] ref Array byData, [In] int Width, [In] int Height, [In] int BitsPerPixel);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetBitmapVB(out Array byData, out int pWidth, out int pHeight, out int pBitsPerPixel);
    }

    /// <summary>
    /// Repeats every IMVImageFileSource2 member in the same order and adds none, so its slots line
    /// up with version 2.
    /// </summary>
    [Guid("4AB392F4-6DF0-4358-9DAF-A6EEC444EEEB")]
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVImageFileSource3 : IMVImageFileSource2
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void GetBitmap([In] int cMax, out byte pbyBitmap);
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void PutBitmap([In] int cMax, [In] ref byte pbyBitmap);
        [DispId(1610678274)]
        new string ImageFile
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        [DispId(1610678276)]
        new int StreamImage
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }
        [DispId(1610678278)]
        new double FrameRate
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void PutBitmapVB([In] ref Array byData, [In] int Width, [In] int Height, [In] int BitsPerPixel);
        [MethodImpl(MethodImplOptions.InternalCall)]
        new void GetBitmapVB(out Array byData, out int pWidth, out int pHeight, out int pBitsPerPixel);
    }

    /// <summary>
    /// Shape of the managed handler for MVFilterMessage; it is not exposed to COM.
    /// </summary>
    [ComVisible(false)]
    public delegate void IMVFilterEvents_MVFilterMessageEventHandler([In] int iMessage);

    /// <summary>
    /// Implements the outgoing interface on the managed side. m_dwCookie holds the cookie that
    /// identifies this sink's connection and stays zero until it is set.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class IMVFilterEvents_SinkHelper : IMVFilterEvents
    {
        public int m_dwCookie;
        public IMVFilterEvents_MVFilterMessageEventHandler m_MVFilterMessageDelegate;
        /// <summary>
        /// A message that arrives before a delegate is attached, or after it is cleared, is dropped
        /// rather than raising a null reference error.
        /// </summary>
        public void MVFilterMessage(int a)
        {
            if (m_MVFilterMessageDelegate != null)
            {
                m_MVFilterMessageDelegate(a);
            }
        }
        /// <summary>
        /// Internal, so only code in this assembly can create a sink; both fields start empty.
        /// </summary>
        internal IMVFilterEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_MVFilterMessageDelegate = null;
        }
    }

    /// <summary>
    /// Takes the image dimensions and depth as three plain ints in one call.
    /// </summary>
    [Guid("88C6E1F2-1475-4735-BC64-8794A574B6F2")]
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVSetImageFormat
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetImageFormat([In] int Width, [In] int Height, [In] int depth);
    }

    /// <summary>
    /// Pack = 1 keeps each entry at exactly four bytes in blue, green, red, reserved order,
    /// matching the Windows RGBQUAD, which the 1024-byte table in _MV_BITMAP relies on.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct _MV_RGB_VALUE
    {
        public byte MV_Blue;
        public byte MV_Green;
        public byte MV_Red;
        public byte MV_Reserved;
    }
}
