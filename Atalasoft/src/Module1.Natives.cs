// The second part of Module1: its native declarations, whose native half is not in the sources.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using Atalasoft.Imaging;

internal partial class Module1
{
    /// <summary>
    /// FixedAddressValueType keeps each of these statics at one address for the life of the domain,
    /// so a pointer taken to the field stays valid while native code holds it.
    /// </summary>
    [FixedAddressValueType]
    internal static uint gh;

    [FixedAddressValueType]
    internal static uint f8;

    [FixedAddressValueType]
    internal static bool fj;

    [FixedAddressValueType]
    internal static bool fl;

    [FixedAddressValueType]
    internal static bool fk;

    [FixedAddressValueType]
    internal static bool fu;

    [FixedAddressValueType]
    internal static int ge;

    [FixedAddressValueType]
    internal static int fm;

    [FixedAddressValueType]
    internal static uint f2;

    /// <summary>
    /// Each is a pointer to a slot holding a function pointer that takes nothing and returns void,
    /// not a function pointer itself.
    /// </summary>
    [FixedAddressValueType]
    internal unsafe static delegate*<void>* f3;

    [FixedAddressValueType]
    internal unsafe static delegate*<void>* f4;

    /// <summary>
    /// MethodImplOptions.Unmanaged gives these methods a body in unmanaged code, PreserveSig keeps
    /// the signature exactly as declared, and SuppressUnmanagedCodeSecurity drops the caller
    /// security check on each call.
    /// </summary>
    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* at();

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public static extern void @as();

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public static extern void ah();

    /// <summary>
    /// The return is read as one byte, zero false and any other value true, not as a four-byte
    /// Win32 BOOL.
    /// </summary>
    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    public static extern bool al();

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    public static extern bool ak();

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public static extern void s();

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public static extern void l();

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public static extern void o();

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public static extern void y();

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    public static extern bool w();

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public static extern void x();

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void d(atalawk* self);

    /// <summary>
    /// The overloads named a differ only in their parameters, so changing an argument's type at a
    /// call site can quietly bind it to another overload.
    /// </summary>
    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(delegate*<void> function);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern AtalaImage a(atalabpm* self, void* page, SmoothingMode smoothing, int resolution, int flags);

    /// <summary>
    /// withAlpha goes across as a single byte, the same one-byte layout as the bool returns above.
    /// </summary>
    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern AtalaImage a(atalabpm* self, void* page, int resolution, RectangleF region, SizeF size, int flags, [MarshalAs(UnmanagedType.U1)] bool withAlpha);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(void** destination, uint count, void** value, atalagx* allocator);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(void** destination, uint count, void** value);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void** a(uint count, int value);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(atalaaqg* self, object value);

    /// <summary>
    /// Maps a bit depth to the matching PixelFormat; the result depends on bitsPerPixel alone, for
    /// example 24 gives Pixel24bppBgr and 32 gives Pixel32bppBgra.
    /// </summary>
    internal unsafe static PixelFormat a(atalabpm* self, int bitsPerPixel)
    {
        switch (bitsPerPixel)
        {
            // Depths 1, 4 and 8 map to indexed formats, whose pixels are palette entries rather
            // than colours.
            case 1:
                return PixelFormat.Pixel1bppIndexed;
            case 4:
                return PixelFormat.Pixel4bppIndexed;
            case 8:
                return PixelFormat.Pixel8bppIndexed;
            case 24:
                return PixelFormat.Pixel24bppBgr;
            case 32:
                return PixelFormat.Pixel32bppBgra;
        }
        // Any other depth, such as 16 or 0, throws instead of falling back to a default format.
        throw new NotSupportedException();
    }
}
