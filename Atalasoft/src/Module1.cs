/*
 * Exposes native entry points as extern statics and builds managed helpers on them: point-to-pixel
 * arithmetic, page-rendering overloads, conversion of a bitmap header plus raw bits into an
 * AtalaImage, a small array of 4-byte slots, and module start-up and shut-down bookkeeping. The
 * rendering overloads turn Rectangle and Size arguments into RectangleF and SizeF and then
 * converge on a few locked paths. Each native call on a document or page that is wrapped in
 * Monitor.Enter/Exit uses the object returned by atalab0t.a() as the lock, so those calls are
 * serialised across threads. Pointers are held in 32-bit int fields throughout, so every slot and
 * field read here is 4 bytes wide.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Permissions;
using System.Threading;
using System.Runtime.ConstrainedExecution;
using Atalasoft.Imaging;
using Atalasoft.Imaging.ImageProcessing.Transforms;
using Atalasoft.Imaging.Memory;

internal partial class Module1
{
    /// <summary>
    /// The extern members that follow have no managed body: MethodImplOptions.Unmanaged marks each
    /// as implemented in native code, and SuppressUnmanagedCodeSecurity removes the stack walk for
    /// unmanaged-code permission on every call.
    /// </summary>
    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern atalabw8* a(atalabw8* self, atalabw8* other);
    
    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void b(atalabw8* self);
    
    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern sbyte* a(atalabw8* self);
    
    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern atalabdr* a(atalabdr* self, atalabdr* other);
    
    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern atalaahr* a(atalaahr* self, atalaahr* other);
    
    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void z(void* memory);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void y(void* memory);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern atalabl3* a(atalabl3* self, atalabl3* other);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void b(atalabl3* self);
    
    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern atalabw8* le(atalabw8* self);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern atalabw8* a(atalabw8* self, sbyte character);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int j();

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int x(void* handle);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int b(int value);

    /// <summary>
    /// Besides Unmanaged, PreserveSig asks that the method signature be exported exactly as
    /// declared, with no HRESULT or return-value rewriting.
    /// </summary>
    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int w(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void v(void* handle);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(void* handle, atalao2* data);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(void* handle, void* target, int value1, int value2, int value3, int value4, int value5, int value6, int value7);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int u(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void t(void* handle);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void f(void* handle, int value);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* s(void* handle);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(void* handle, void* data, int value, void* context);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* e(void* handle, int index);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* a(atalaa2g* self, sbyte* text);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern double r(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void q(void* handle);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(void* first, void* second);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void p(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(void* handle, sbyte* text, float* value1, float* value2, float* value3, float* value4);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* a(int value1, int value2, int value3, void* data, int value4);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(void* handle, int value1, int value2, int value3, int value4, int value5, int value6, int value7, int value8);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint i();

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* b(uint size);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern double o(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(void* handle, void** data, atalaajz** info, int* value1, void** bits, int* value2, float* value3);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int n(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int m(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void b(sbyte* first, sbyte* second);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint a(void* handle, sbyte* text, void* buffer, uint size);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* a(void* destination, void* source, uint size);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int h();

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern atalabym* a(sbyte* text);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(int* target, int value);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(sbyte* first, sbyte* second);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void g();

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(int* target, int value, int comparand);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void l(void* handle);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern atalabw8* a(atalabw8* self, sbyte* text);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* a(uint size);
    
    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void f();

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern atalabl3* a(atalabl3* self, sbyte** text);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern atalabl3* a(atalabl3* self);
    
    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(atalabox* handle);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(atalabox* handle, int value);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern atalabox* a(sbyte* first, sbyte* second, sbyte* third, atalab0n* options);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void k(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int j(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int i(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int h(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int g(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void f(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* e(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int d(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void b(void* handle, int index, double* value1, double* value2, double* value3, double* value4);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* d(void* handle, int index);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(void* handle, int index, double* value1, double* value2, double* value3, double* value4);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* a(void* handle, ushort* text, uint length, int value);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(void* handle, int index, double* value1, double* value2);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int b(void* handle, double value1, double value2, double value3, double value4);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern double c(void* handle, int index);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(void* handle, double value1, double value2, double value3, double value4);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int c(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(void* handle, int value1, int value2);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(void* handle, int value1, int value2, int value3, int value4, int value5, double value6, double value7, int* result1, int* result2);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(void* handle, double value1, double value2, double value3, double value4, ushort* text, int length);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(void* handle, int value1, int value2, int value3, int value4, int value5, int value6, int value7, double* result1, double* result2);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern sbyte* b(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(void* handle, int value1, int value2, ushort* text);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint b(void* handle, int index);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(void* handle, int index, int* result1, int* result2);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(void* handle, int index);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(void* handle);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* e();

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void a(int value);

    [MethodImplAttribute(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void d();

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void lf(uint value);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public extern static void a(string message, Exception exception);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public extern static void a(string message);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public extern static void c();

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public extern static void a(Exception exception, Exception nestedException);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public extern static void a(EventHandler handler);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public extern static void b();

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int a(atalabdk* handle);

    [MethodImplAttribute(MethodImplOptions.Unmanaged), SuppressUnmanagedCodeSecurity]
    public static extern void a();
    
    /// <summary>
    /// Each static below carries FixedAddressValueType, which keeps the field at one fixed address
    /// for its whole lifetime so native code can hold a pointer to it.
    /// </summary>
    [FixedAddressValueType]
    internal static int e1;
    
    [FixedAddressValueType]
    internal static atalabq6.a e4;
    
    [FixedAddressValueType]
    internal static bool e6;
    
    [FixedAddressValueType]
    internal static atalabq6.a e9;
    
    [FixedAddressValueType]
    internal static int fb;
    
    [FixedAddressValueType]
    internal static atalabq6.a fe;
    
    [FixedAddressValueType]
    internal static atalabq6.a fh;
    
    [FixedAddressValueType]
    internal static uint fy;
    
    [FixedAddressValueType]
    internal static atalaaqg fz;
    
    /// <summary>
    /// f1 and f5 are set by m to the same 128-byte unmanaged block, and fy is set to 32 there, the
    /// number of 4-byte function-pointer slots that block holds.
    /// </summary>
    [FixedAddressValueType]
    internal unsafe static delegate*<void>* f1;
    
    [FixedAddressValueType]
    internal unsafe static delegate*<void>* f5;
    
    /// <summary>
    /// Treats the memory 12 bytes past self as an atalabw8 and returns the sbyte pointer that
    /// a(atalabw8*) yields for it; kz below does the same for a different pointer type.
    /// </summary>
    internal unsafe static sbyte* ky(atalaa5q* self)
    {
        return a((atalabw8*)((nint)self + 12));
    }
    
    internal unsafe static sbyte* kz(atalab2b* self)
    {
        return a((atalabw8*)((nint)self + 12));
    }

    /// <summary>
    /// Stores the pointer value, cast to a 32-bit int, into the first 4 bytes of self and returns
    /// self so the call can be chained.
    /// </summary>
    internal unsafe static atalabh9* a(atalabh9* self, void** value)
    {
        *(int*)self = (int)value;
        return self;
    }
    
    /// <summary>
    /// Widens each integer edge to float; values beyond 2^24 in magnitude can lose precision in the
    /// float.
    /// </summary>
    internal static RectangleF a(Rectangle rectangle)
    {
        return new RectangleF(rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height);
    }

    internal static SizeF a(Size size)
    {
        return new SizeF(size.Width, size.Height);
    }

    /// <summary>
    /// Math.Round uses round-half-to-even by default, so 2.5f gives 2 and 3.5f gives 4, not always
    /// the larger neighbour.
    /// </summary>
    internal static int b(float value)
    {
        return (int)Math.Round(value);
    }

    /// <summary>
    /// Rounds toward positive infinity: 2.1f gives 3, and -2.1f gives -2.
    /// </summary>
    internal static int a(float value)
    {
        return (int)Math.Ceiling(value);
    }

    /// <summary>
    /// Returns its argument unchanged; together with the empty c below there is no state to set up
    /// or tear down for atalabpm.
    /// </summary>
    internal unsafe static atalabpm* d(atalabpm* self)
    {
        return self;
    }
    
    internal unsafe static void c(atalabpm* self)
    {
    }
    
    internal unsafe static void b(atalabpm* self)
    {
        a(at());
    }
    
    /// <summary>
    /// Forwards to o(page); a(atalabpm*, void*, int, int*, int*) below stores this result as the
    /// width in points.
    /// </summary>
    internal unsafe static double h(atalabpm* self, void* page)
    {
        return o(page);
    }

    /// <summary>
    /// Forwards to r(page); the size helpers below store this result as the height in points.
    /// </summary>
    internal unsafe static double g(atalabpm* self, void* page)
    {
        return r(page);
    }

    /// <summary>
    /// Calls v on the document while holding the shared lock, with the release in finally so an
    /// exception from v does not leave the lock held.
    /// </summary>
    internal unsafe static void f(atalabpm* self, void* document)
    {
        Monitor.Enter(atalab0t.a());
        try
        {
            v(document);
        }
        finally
        {
            Monitor.Exit(atalab0t.a());
        }
    }

    /// <summary>
    /// Truncates the float from a toward zero, so 100.9 pixels becomes 100 rather than 101.
    /// </summary>
    internal static int b(double points, int resolution)
    {
        return (int)a(points, resolution);
    }

    /// <summary>
    /// Converts points at 72 per inch to pixels at the given resolution: 612 points at 150 gives
    /// 612 / 72 = 8.5 inches, times 150 = 1275.
    /// </summary>
    internal static float a(double points, int resolution)
    {
        return (float)(points / 72d * resolution);
    }

    /// <summary>
    /// Converts each edge independently, each truncated on its own, so left plus width can differ
    /// by one from a separately converted right edge; for example a left of 36 points at 200 gives
    /// 100.
    /// </summary>
    internal unsafe static void a(RectangleF bounds, int resolution, int* left, int* top, int* width, int* height)
    {
        *left = b((double)bounds.Left, resolution);
        *top = b((double)bounds.Top, resolution);
        *width = b((double)bounds.Width, resolution);
        *height = b((double)bounds.Height, resolution);
    }

    /// <summary>
    /// Both sizes are truncated to whole pixels: 595 points at 96 gives 595 / 72 * 96 = 793.33,
    /// stored as 793.
    /// </summary>
    internal unsafe static void a(atalabpm* self, void* page, int resolution, int* width, int* height)
    {
        double heightPoints;
        double widthPoints = h(self, page);
        heightPoints = g(self, page);
        *width = b(widthPoints, resolution);
        *height = b(heightPoints, resolution);
    }

    /// <summary>
    /// Although the outputs are float, each value passes through an int cast first, so 793.33 is
    /// stored as 793.0 and the fraction is dropped.
    /// </summary>
    internal unsafe static void a(atalabpm* self, void* page, int resolution, float* width, float* height)
    {
        double heightPoints;
        double widthPoints = h(self, page);
        heightPoints = g(self, page);
        *width = (int)a(widthPoints, resolution);
        *height = (int)a(heightPoints, resolution);
    }

    /// <summary>
    /// Renders one page of a document under the shared lock: takes the page pointer from e for
    /// pageIndex, returns null when that pointer is zero, otherwise renders it with the
    /// five-argument a overload and then passes the page to p. Monitor is re-entrant, so overloads
    /// that take the same lock again on this thread do not block.
    /// </summary>
    internal unsafe static AtalaImage a(atalabpm* self, void* document, int pageIndex, SmoothingMode smoothing, int resolution, int flags)
    {
        void* page;
        AtalaImage result;
        AtalaImage image = null;
        Monitor.Enter(atalab0t.a());
        try
        {
            page = e(document, pageIndex);
            if ((void*)0 != page)
            {
                image = a(self, page, smoothing, resolution, flags);
                p(page);
                result = image;
            }
            else
            {
                result = null;
            }
        }
        finally
        {
            Monitor.Exit(atalab0t.a());
        }
        return result;
    }

    /// <summary>
    /// Widens the integer region and forwards to the RectangleF overload, which derives the target
    /// size from the region.
    /// </summary>
    internal unsafe static AtalaImage a(atalabpm* self, void* document, int pageIndex, SmoothingMode smoothing, int resolution, Rectangle region, int flags)
    {
        RectangleF bounds = a(region);
        return a(self, document, pageIndex, smoothing, resolution, bounds, flags);
    }

    /// <summary>
    /// Widens both region and target size and forwards to the document overload that takes
    /// RectangleF and SizeF.
    /// </summary>
    internal unsafe static AtalaImage a(atalabpm* self, void* document, int pageIndex, SmoothingMode smoothing, int resolution, Rectangle region, Size size, int flags)
    {
        RectangleF bounds;
        SizeF targetSize = a(size);
        bounds = a(region);
        return a(self, document, pageIndex, smoothing, resolution, bounds, targetSize, flags);
    }
    
    /// <summary>
    /// Page-pointer variant: the region is widened with a(Rectangle) and passed to the RectangleF
    /// page overload below.
    /// </summary>
    internal unsafe static AtalaImage a(atalabpm* self, void* page, SmoothingMode smoothing, int resolution, Rectangle region, int flags)
    {
        return a(self, page, smoothing, resolution, a(region), flags);
    }

    internal unsafe static AtalaImage a(atalabpm* self, void* page, SmoothingMode smoothing, int resolution, Rectangle region, Size size, int flags)
    {
        RectangleF bounds;
        SizeF targetSize = a(size);
        bounds = a(region);
        return a(self, page, smoothing, resolution, bounds, targetSize, flags);
    }

    /// <summary>
    /// The target size is the region size truncated toward zero, so a region 100.7 wide gives a
    /// target 100 wide.
    /// </summary>
    internal unsafe static AtalaImage a(atalabpm* self, void* document, int pageIndex, SmoothingMode smoothing, int resolution, RectangleF region, int flags)
    {
        SizeF targetSize;
        Size size = new Size((int)((double)region.Width), (int)((double)region.Height));
        targetSize = (SizeF)size;
        return a(self, document, pageIndex, smoothing, resolution, region, targetSize, flags);
    }

    /// <summary>
    /// Same pattern as the overload at 445: fetch the page with e under the lock, render it with
    /// the region and target size, pass it to p, and return null when e yields a zero pointer.
    /// </summary>
    internal unsafe static AtalaImage a(atalabpm* self, void* document, int pageIndex, SmoothingMode smoothing, int resolution, RectangleF region, SizeF size, int flags)
    {
        void* page;
        AtalaImage result;
        AtalaImage image = null;
        Monitor.Enter(atalab0t.a());
        try
        {
            page = e(document, pageIndex);
            if ((void*)0 != page)
            {
                image = a(self, page, smoothing, resolution, region, size, flags);
                p(page);
                result = image;
            }
            else
            {
                result = null;
            }
        }
        finally
        {
            Monitor.Exit(atalab0t.a());
        }
        return result;
    }
    
    /// <summary>
    /// Derives the target size by truncating the region size, as the document overload at 499 does,
    /// then renders with it.
    /// </summary>
    internal unsafe static AtalaImage a(atalabpm* self, void* page, SmoothingMode smoothing, int resolution, RectangleF region, int flags)
    {
        SizeF targetSize;
        Size size = new Size((int)((double)region.Width), (int)((double)region.Height));
        targetSize = (SizeF)size;
        return a(self, page, smoothing, resolution, region, targetSize, flags);
    }

    /// <summary>
    /// Returns null for a null page; otherwise renders through the seven-argument overload with
    /// withAlpha false, inside the shared lock.
    /// </summary>
    internal unsafe static AtalaImage a(atalabpm* self, void* page, SmoothingMode smoothing, int resolution, RectangleF region, SizeF size, int flags)
    {
        AtalaImage image = null;
        Monitor.Enter(atalab0t.a());
        AtalaImage result;
        try
        {
            image = null;
            if (page != null)
            {
                image = a(self, page, resolution, region, size, flags, false);
            }
            result = image;
        }
        finally
        {
            Monitor.Exit(atalab0t.a());
        }
        return result;
    }
    
    /// <summary>
    /// Rescales each axis only when the target size differs from the region on that axis: a region
    /// 200 wide, a target 100 wide and scaleX 1.5 give 1.5 * 100 / 200 = 0.75. A zero region width
    /// with a nonzero target width divides by zero in double arithmetic, which yields infinity
    /// rather than an exception.
    /// </summary>
    internal unsafe static SizeF a(atalabpm* self, RectangleF region, SizeF size, float scaleX, float scaleY)
    {
        float adjustedY; float adjustedX = scaleX; adjustedY = scaleY;
        float regionHeight; float regionWidth;
        regionWidth = region.Width; regionHeight = region.Height;
        if ((double)regionWidth != (double)size.Width)
        {
            adjustedX = (float)((double)adjustedX * (double)size.Width / ((double)regionWidth));
        }
        if ((double)regionHeight != (double)size.Height)
        {
            adjustedY = (float)((double)adjustedY * (double)size.Height / ((double)regionHeight));
        }
        return new SizeF(adjustedX, adjustedY);
    }

    /// <summary>
    /// Integer-region variant of the page overload that takes withAlpha; it widens the region and
    /// forwards.
    /// </summary>
    internal unsafe static AtalaImage a(atalabpm* self, void* page, int resolution, Rectangle region, int flags, [MarshalAs(UnmanagedType.U1)] bool withAlpha)
    {
        RectangleF bounds = a(region);
        return a(self, page, resolution, bounds, flags, withAlpha);
    }

    /// <summary>
    /// Widens both the region and the target size before forwarding with withAlpha unchanged.
    /// </summary>
    internal unsafe static AtalaImage a(atalabpm* self, void* page, int resolution, Rectangle region, Size size, int flags, [MarshalAs(UnmanagedType.U1)] bool withAlpha)
    {
        RectangleF bounds;
        SizeF targetSize = a(size);
        bounds = a(region);
        return a(self, page, resolution, bounds, targetSize, flags, withAlpha);
    }

    /// <summary>
    /// Unlike the overloads at 499 and 534, the target size here copies the region size exactly,
    /// with no truncation.
    /// </summary>
    internal unsafe static AtalaImage a(atalabpm* self, void* page, int resolution, RectangleF region, int flags, [MarshalAs(UnmanagedType.U1)] bool withAlpha)
    {
        SizeF targetSize = new SizeF(region.Width, region.Height);
        return a(self, page, resolution, region, targetSize, flags, withAlpha);
    }

    /// <summary>
    /// Chooses a mode code: withAlpha gives 4; otherwise a w(page) result of 1 gives 1, and any
    /// other result gives 2. w is called even when withAlpha already decides the result.
    /// </summary>
    internal unsafe static int a(atalabpm* self, void* page, [MarshalAs(UnmanagedType.U1)] bool withAlpha)
    {
        int mode = 2;
        int colorMode = w(page);
        if (withAlpha)
        {
            mode = 4;
        }
        else
        {
            if (colorMode == 1)
            {
                mode = 1;
            }
        }
        return mode;
    }
    
    /// <summary>
    /// Returns the pointer from e for pageIndex, taken under the shared lock; the method at 632 is
    /// the one that passes a page pointer to p under the same lock.
    /// </summary>
    internal unsafe static void* a(atalabpm* self, void* document, int pageIndex)
    {
        Monitor.Enter(atalab0t.a());
        void* page;
        try
        {
            page = e(document, pageIndex);
        }
        finally
        {
            Monitor.Exit(atalab0t.a());
        }
        return page;
    }

    internal unsafe static void e(atalabpm* self, void* page)
    {
        Monitor.Enter(atalab0t.a());
        try
        {
            p(page);
        }
        finally
        {
            Monitor.Exit(atalab0t.a());
        }
    }

    /// <summary>
    /// Forwards to n without taking the shared lock, unlike most page calls here.
    /// </summary>
    internal unsafe static int d(atalabpm* self, void* handle)
    {
        return n(handle);
    }

    /// <summary>
    /// Maps any nonzero result from m to true and zero to false, with m called inside the shared
    /// lock.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool c(atalabpm* self, void* handle)
    {
        Monitor.Enter(atalab0t.a());
        bool result;
        try
        {
            int flag;
            if (m(handle) != 0)
            {
                flag = 1;
            }
            else
            {
                flag = 0;
            }
            result = flag != 0;
        }
        finally
        {
            Monitor.Exit(atalab0t.a());
        }
        return result;
    }
    
    /// <summary>
    /// Returns u(handle), read under the shared lock.
    /// </summary>
    internal unsafe static int b(atalabpm* self, void* handle)
    {
        Monitor.Enter(atalab0t.a());
        int value;
        try
        {
            value = u(handle);
        }
        finally
        {
            Monitor.Exit(atalab0t.a());
        }
        return value;
    }

    /// <summary>
    /// Builds an AtalaImage from a bitmap header and raw pixel bytes; the offsets read match the
    /// Windows BITMAPINFOHEADER layout. It allocates contiguous pixel memory, copies size bytes
    /// into it, reads a palette for bit depths up to 8, sets resolution when both per-meter values
    /// are positive, and flips the image vertically when the height field is positive. Everything
    /// runs under the shared lock, and the index argument plays no part in the result.
    /// </summary>
    internal unsafe static AtalaImage a(atalabpm* self, atalaajz* bitmapInfo, int index, void* bits, int size)
    {
        atalaaj5* header;
        int entry;
        Palette palette; PixelMemory memory = null;
        AtalaImage image;
        int paletteCount;
        Atalasoft.Imaging.PixelFormat pixelFormat; palette = null; image = null;
        FlipCommand flip = null; Monitor.Enter(atalab0t.a());
        AtalaImage result;
        try
        {
            header = (atalaaj5*)bitmapInfo;
            Dpi dpi;
            double dpiY; double dpiX;
            // The ushort at offset 14 is the bit count and the int at offset 4 the width; both
            // feed RowStride, and the bit count also selects the pixel format on the next line.
            int rows; int stride = PixelFormatUtilities.RowStride((int)(*(ushort*)((nint)header + 14)), *(int*)((nint)header + 4));
            pixelFormat = a(self, (int)(*(ushort*)((nint)header + 14)));
            rows = b(*(int*)((nint)header + 8));
            // The allocation asks for size bytes laid out as rows rows of stride bytes; a null
            // result is turned into OutOfMemoryException below.
            memory = PixelMemoryFactory.Factory.Allocate(new PixelMemoryFactoryParameters((long)size, rows, stride, 0, true));
            if ((object)memory == null)
            {
                throw new OutOfMemoryException("Out of memory allocating image for PDF page image");
            }
            // Pixel data is copied as one block, so non-contiguous memory is rejected here before
            // any copy is attempted.
            PixelMemory.ThrowOnNonContiguous(memory);
            PixelMemoryLocker locker = new PixelMemoryLocker(memory);
            try
            {
                // Passes the locked pixel data pointer, bits and size to the three-argument a,
                // which takes a destination, a source and a byte count; the locker is disposed in
                // finally so the memory is unlocked even if that call throws.
                a((void*)(IntPtr)PixelMemory.PixelDataFromPixelMemory(memory), bits, (uint)size);
            }
            finally
            {
                if ((object)locker != null)
                {
                    ((ResourceReleaser<PixelMemory>)locker).Dispose();
                }
            }
            palette = null;
            if (*(ushort*)((nint)header + 14) <= 8)
            {
                // A zero colors-used count at offset 32 means the full table for the bit depth: 4
                // bits gives 1 << 4 = 16 entries.
                if (0 == *(int*)((nint)header + 32))
                {
                    paletteCount = 1 << *(ushort*)((nint)header + 14);
                }
                else
                {
                    paletteCount = *(int*)((nint)header + 32);
                }
                palette = new Palette(paletteCount);
                entry = 0;
                while (entry < paletteCount)
                {
                    // Palette entries are 4 bytes each starting at offset 40, stored blue, green,
                    // red, reserved; bytes +2, +1 and +0 become red, green and blue, and the
                    // fourth byte is ignored, so every colour is opaque.
                    System.Drawing.Color color = System.Drawing.Color.FromArgb((int)(*(byte*)((nint)header + 40 + entry * 4 + 2)), (int)(*(byte*)((nint)header + 40 + entry * 4 + 1)), (int)(*(byte*)((nint)header + 40 + entry * 4)));
                    palette.SetEntry(entry, color);
                    entry = entry + 1;
                }
            }
            else
            {
                palette = null;
            }
            // An 8-bit indexed image whose palette IsGray reports as gray is relabelled as 8-bit
            // grayscale, keeping the same pixel bytes.
            if (Atalasoft.Imaging.PixelFormat.Pixel8bppIndexed == pixelFormat && palette != null && palette.IsGray())
            {
                pixelFormat = Atalasoft.Imaging.PixelFormat.Pixel8bppGrayscale;
            }
            // The width comes from the header while the height comes from the allocated memory, so
            // the rows value computed above decides the image height.
            image = new AtalaImage(memory, *(int*)((nint)header + 4), memory.Height, pixelFormat);
            if (*(ushort*)((nint)header + 14) <= 8)
            {
                image.Palette = palette;
            }
            // Per-meter counts convert to dots per inch by dividing by 39.3700787 and rounding:
            // 3780 gives 96. The resolution is left unset unless both axes are positive.
            if (*(int*)((nint)header + 24) > 0 && *(int*)((nint)header + 28) > 0)
            {
                dpiX = Math.Round((double)(*(int*)((nint)header + 24) / 39.3700787), 0);
                dpiY = Math.Round((double)(*(int*)((nint)header + 28) / 39.3700787), 0);
                dpi = new Dpi(dpiX, dpiY, ResolutionUnit.DotsPerInch);
                image.Resolution = dpi;
            }
            // A positive value at offset 8 means the rows are stored bottom-up, so the image is
            // flipped vertically; zero or a negative value leaves the rows as copied.
            if (*(int*)((nint)header + 8) > 0)
            {
                flip = new FlipCommand(FlipDirection.Vertical);
                flip.Apply(image);
            }
            result = image;
        }
        finally
        {
            Monitor.Exit(atalab0t.a());
        }
        return result;
    }
    
    /// <summary>
    /// Passes the pointers as 32-bit ints to a(int*, int, int) and casts the int result back to a
    /// pointer.
    /// </summary>
    internal unsafe static void* a(void** target, void* value, void* comparand)
    {
        return (void*)a((int*)target, (int)value, (int)comparand);
    }
    
    /// <summary>
    /// Same 32-bit narrowing as above, through the two-argument a(int*, int).
    /// </summary>
    internal unsafe static void* a(void** target, void* value)
    {
        return (void*)a((int*)target, (int)value);
    }
    
    /// <summary>
    /// The atalaafr methods below mirror the atalabpm ones: self returned unchanged, and the same
    /// lock pattern around v, e and p.
    /// </summary>
    internal unsafe static atalaafr* c(atalaafr* self)
    {
        return self;
    }
    
    internal unsafe static void b(atalaafr* self)
    {
        g();
    }
    
    internal unsafe static void e(atalaafr* self, void* document)
    {
        Monitor.Enter(atalab0t.a());
        try
        {
            v(document);
        }
        finally
        {
            Monitor.Exit(atalab0t.a());
        }
    }
    
    internal unsafe static void* a(atalaafr* self, void* document, int pageIndex)
    {
        Monitor.Enter(atalab0t.a());
        void* page;
        try
        {
            page = e(document, pageIndex);
        }
        finally
        {
            Monitor.Exit(atalab0t.a());
        }
        return page;
    }
    
    internal unsafe static void d(atalaafr* self, void* page)
    {
        Monitor.Enter(atalab0t.a());
        try
        {
            p(page);
        }
        finally
        {
            Monitor.Exit(atalab0t.a());
        }
    }
    
    internal unsafe static int c(atalaafr* self, void* handle)
    {
        return n(handle);
    }
    
    /// <summary>
    /// Forwards to o, the value the atalabpm helpers use as the width in points.
    /// </summary>
    internal unsafe static double b(atalaafr* self, void* page)
    {
        return o(page);
    }
    
    /// <summary>
    /// Forwards to r, the value the atalabpm helpers use as the height in points.
    /// </summary>
    internal unsafe static double a(atalaafr* self, void* page)
    {
        return r(page);
    }
    
    /// <summary>
    /// Clears the array through b and a first; bit 0 of flags then decides whether self itself is
    /// passed to z, so flags 1 or 3 do and flags 0 or 2 do not. Returns self either way.
    /// </summary>
    internal unsafe static void* d(atalaapk* self, uint flags)
    {
        b(self);
        if ((flags & 1u) != 0u)
        {
            z(self);
        }
        return self;
    }

    internal unsafe static void b(atalaapk* self)
    {
        a(self);
    }

    /// <summary>
    /// The fields at +4, +8 and +12 hold the start, end of used slots and end of capacity; the
    /// count is (end - start) / 4, so start 0x1000 and end 0x1010 give 4. A zero start means no
    /// storage and a count of 0.
    /// </summary>
    internal unsafe static uint la(atalaapk* self)
    {
        int count;
        if (0 == *(int*)((nint)self + 4))
        {
            count = 0;
        }
        else
        {
            count = (*(int*)((nint)self + 8) - *(int*)((nint)self + 4)) >> 2;
        }
        return (uint)count;
    }

    /// <summary>
    /// An index at or beyond the count calls f() first; the slot address is start + index * 4, so
    /// index 3 lands 12 bytes past the start.
    /// </summary>
    internal unsafe static void** b(atalaapk* self, uint index)
    {
        if (index >= la(self))
        {
            f();
        }
        return (void**)((nint)(*(int*)((nint)self + 4)) + (int)(index * 4u));
    }
    
    /// <summary>
    /// When storage exists, passes the used range [start, end) to a(self, first, last), then hands
    /// the block to a(atalagx*, void**, uint), which passes it to z. Zeroing all three fields
    /// afterwards means a second call finds no storage and does nothing.
    /// </summary>
    internal unsafe static void a(atalaapk* self)
    {
        if (0 != *(int*)((nint)self + 4))
        {
            a(self, (void**)(*(int*)((nint)self + 4)), (void**)(*(int*)((nint)self + 8)));
            a((atalagx*)self, (void**)(*(int*)((nint)self + 4)), (uint)((*(int*)((nint)self + 12) - *(int*)((nint)self + 4)) >> 2));
        }
        (*(int*)((nint)self + 4)) = 0;
        (*(int*)((nint)self + 8)) = 0;
        (*(int*)((nint)self + 12)) = 0;
    }

    /// <summary>
    /// Forwards other to a(atalagx*, atalagx*), which ignores it, and returns self.
    /// </summary>
    internal unsafe static atalaaue* a(atalaaue* self, atalagx* other)
    {
        a((atalagx*)self, other);
        return self;
    }

    internal unsafe static atalagx* a(atalagx* self)
    {
        return self;
    }
    
    internal unsafe static atalagx* a(atalagx* self, atalagx* other)
    {
        return self;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool a(atalaapk* self, uint count)
    {
        bool result; (*(int*)((nint)self + 4)) = 0; (*(int*)((nint)self + 8)) = 0;
        (*(int*)((nint)self + 12)) = 0;
        if (count == 0u)
        {
            result = false;
        }
        else
        {
            if (lb(self) < count)
            {
                @as();
            }
            else
            {
                (*(int*)((nint)self + 4)) = (int)a((atalagx*)self, count);
                (*(int*)((nint)self + 8)) = *(int*)((nint)self + 4);
                (*(int*)((nint)self + 12)) = (*(int*)((nint)self + 4)) + (int)(count * 4);
            }
            result = true;
        }
        return result;
    }
    
    /// <summary>
    /// Forwards the slot range with self as the allocator argument.
    /// </summary>
    internal unsafe static void a(atalaapk* self, void** first, void** last)
    {
        a(first, last, (atalagx*)self);
    }
    
    /// <summary>
    /// Writes value into count slots from destination and returns the address just past the last
    /// one: destination + count * 4.
    /// </summary>
    internal unsafe static void** a(atalaapk* self, void** destination, uint count, void** value)
    {
        a(destination, count, value, (atalagx*)self);
        return (void**)((nint)destination + (int)(count * 4));
    }
    
    /// <summary>
    /// Only the memory pointer is passed on to z; the count is not used.
    /// </summary>
    internal unsafe static void a(atalagx* self, void** memory, uint count)
    {
        z(memory);
    }
    
    internal unsafe static uint lb(atalaapk* self)
    {
        return lc((atalagx*)self);
    }
    
    /// <summary>
    /// Gets storage by calling a(count, 0); the atalagx argument plays no part.
    /// </summary>
    internal unsafe static void** a(atalagx* self, uint count)
    {
        return a(count, 0);
    }
    
    /// <summary>
    /// 1073741823 is 0x3FFFFFFF, the largest count whose byte size count * 4 = 0xFFFFFFFC still
    /// fits in 32 bits; since it is greater than zero, the fallback of 1 is never chosen.
    /// </summary>
    internal unsafe static uint lc(atalagx* self)
    {
        uint limit = 1073741823u;
        uint chosen;
        if (0u < limit)
        {
            chosen = limit;
        }
        else
        {
            chosen = 1u;
        }
        return chosen;
    }

    /// <summary>
    /// Returns a default atalasw value; the ranges themselves are not examined.
    /// </summary>
    internal unsafe static atalasw a(void*** first, void*** last)
    {
        return new atalasw();
    }
    
    /// <summary>
    /// Returns without touching the range.
    /// </summary>
    internal unsafe static void a(void** first, void** last, atalagx* allocator, atalasw category)
    {
        return;
    }

    /// <summary>
    /// Drops the allocator, category and tag and forwards to a(destination, count, value).
    /// </summary>
    internal unsafe static void a(void** destination, uint count, void** value, atalagx* allocator, atalasw category, atalaa9b tag)
    {
        a(destination, count, value);
    }

    /// <summary>
    /// Returns self without storing value.
    /// </summary>
    internal unsafe static atalabyb* a(atalabyb* self, void*** value)
    {
        return self;
    }

    /// <summary>
    /// Reads the slot through the tagged overload below, which returns the 4-byte value stored at
    /// the iterator address as a pointer.
    /// </summary>
    internal unsafe static void** a(void*** iterator)
    {
        atalaaur tag = new atalaaur();
        return a(iterator, tag);
    }

    /// <summary>
    /// Copies the 4-byte value at value into each of count consecutive slots from destination; a
    /// count of 0 writes nothing.
    /// </summary>
    internal unsafe static void a(void** destination, uint count, void** value, atalaa9b tag)
    {
        while (0u < count)
        {
            *(int*)destination = *(int*)value;
            count = count - 1u;
            destination = (void**)((nint)destination + 4);
        }
    }
    
    internal unsafe static void** a(void*** iterator, atalaaur tag)
    {
        return (void**)(*(int*)iterator);
    }

    /// <summary>
    /// Wraps the pointers in IntPtr and casts both sizes to int before calling atalaaq1.a; in the
    /// default unchecked context a size above int.MaxValue becomes negative.
    /// </summary>
    internal unsafe static int a(void* destination, uint destinationSize, byte* source, uint sourceSize)
    {
        return atalaaq1.a(new IntPtr(destination), (int)destinationSize, new IntPtr(source), (int)sourceSize);
    }
    
    /// <summary>
    /// The offset is added in 64-bit arithmetic and the sum is then cut to 32 bits, so 0x7FFFFFF0
    /// plus 0x20 wraps to a negative address value.
    /// </summary>
    internal static nint a(IntPtr pointer, int offset)
    {
        int address = (int)(pointer.ToInt64() + offset);
        return new IntPtr(address);
    }
    
    /// <summary>
    /// Stores the text pointer as a 32-bit int in the first field of self; a(atalabf6*) below later
    /// passes that stored pointer to y.
    /// </summary>
    internal unsafe static atalabf6* a(atalabf6* self, ushort* text)
    {
        *(int*)self = (int)text;
        return self;
    }
    
    internal unsafe static void a(atalabf6* self)
    {
        y((void*)(*(int*)self));
    }

    /// <summary>
    /// gh equal to uint.MaxValue is treated as unset, so this returns true whenever gh holds any
    /// other value.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool aq()
    {
        return gh != uint.MaxValue;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool ap()
    {
        return gh == 1u;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool ao()
    {
        return gh == 0u;
    }

    /// <summary>
    /// Same unset test as aq, applied to f8.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool an()
    {
        return f8 != uint.MaxValue;
    }

    /// <summary>
    /// Returns true when gh is uint.MaxValue, when f8 is not uint.MaxValue, or when gh is neither 0
    /// nor 1; it returns false only when gh is 0 or 1 and f8 is uint.MaxValue.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool am()
    {
        int first;
        if (gh != uint.MaxValue)
        {
            first = 1;
        }
        else
        {
            first = 0;
        }
        if ((byte)first == 0)
        {
            return true;
        }
        int second;
        if (f8 != uint.MaxValue)
        {
            second = 1;
        }
        else
        {
            second = 0;
        }
        if ((byte)second != 0)
        {
            return true;
        }
        int result;
        if (gh != 1u && gh != 0u)
        {
            result = 1;
        }
        else
        {
            result = 0;
        }
        return (byte)result != 0;
    }

    /// <summary>
    /// The cookie is ignored; the boxed int is a new object on each call and is kept alive only up
    /// to this point, and the result is always 0.
    /// </summary>
    internal unsafe static int ab(void* cookie)
    {
        GC.KeepAlive((object)int.MaxValue);
        return 0;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool aj()
    {
        // && binds tighter than ||, so this is (al() and not fj) or (ak() and not fl and ge equal
        // to 0).
        return al() && !fj || ak() && !fl && ge == 0;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool ai()
    {
        return fk;
    }

    /// <summary>
    /// This method and the six after it each reset one static to zero or false: fb, e1, e6, fe, e9,
    /// fh and e4.
    /// </summary>
    internal static void ag()
    {
        fb = 0;
    }

    /// <summary>
    /// Resetting e1 to 0 lets the handler at 1202 pass its Interlocked.Exchange test again.
    /// </summary>
    internal static void af()
    {
        e1 = 0;
    }

    internal static void ae()
    {
        e6 = false;
    }

    internal static void ad()
    {
        fe = 0;
    }

    internal static void ac()
    {
        e9 = 0;
    }

    internal static void ab()
    {
        fh = 0;
    }

    internal static void aa()
    {
        e4 = 0;
    }
    
    /// <summary>
    /// Stores the failure message in the handle held by self before calling ah(), so a catch block
    /// can read it back through ld.
    /// </summary>
    internal unsafe static void i(atalawk* self)
    {
        a((atalaa4k*)self, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
        ah();
    }

    /// <summary>
    /// Records the failure message first, then passes an EventHandler wrapping the method at 1202
    /// to a(EventHandler).
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static void e(atalawk* self)
    {
        a((atalaa4k*)self, "The C++ module failed to load during registration for the unload events.\n");
        a(new EventHandler(a));
    }
    
    internal static void z()
    {
        l();
    }
    
    /// <summary>
    /// The cookie is ignored. After o(), fj and fl are cleared; only when fu is set does it also
    /// call b(), reset ge to 0 and clear fu, so a second call with fu clear skips that part.
    /// Returns 0.
    /// </summary>
    internal unsafe static int aa(void* cookie)
    {
        o();
        fj = false;
        if (fu)
        {
            b();
            ge = 0;
            fu = false;
        }
        fl = false;
        return 0;
    }

    /// <summary>
    /// Acts only when fb is nonzero, and Interlocked.Exchange sets e1 to 1 so only the first call
    /// to get there proceeds until e1 is reset. It decrements fm, calls l(), and calls y() only
    /// when that decrement reached zero.
    /// </summary>
    [PrePrepareMethod, ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    internal static void a(object sender, EventArgs args)
    {
        if (fb != 0 && Interlocked.Exchange(ref e1, 1) == 0)
        {
            bool last = Interlocked.Decrement(ref fm) == 0;
            l();
            if (last)
            {
                y();
            }
        }
    }

    /// <summary>
    /// Undoes one increment of fm: decrements it, calls z() and, if the count reached zero, y().
    /// Any exception from these steps is passed together with innerException to a(Exception,
    /// Exception), and a throw that is not an Exception passes null as the second argument.
    /// </summary>
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success), DebuggerStepThrough]
    internal static unsafe void a(atalawk* self, Exception innerException)
    {
        try
        {
            bool last = Interlocked.Decrement(ref fm) == 0;
            z();
            if (last)
            {
                y();
            }
        }
        catch (Exception exception)
        {
            a(innerException, exception);
        }
        catch
        {
            a(innerException, (Exception)null);
        }
    }

    /// <summary>
    /// Records the failure message, increments fm, then runs d(self). On failure the increment is
    /// undone through the method at 1216, and the stored message plus the exception go to a(string,
    /// Exception).
    /// </summary>
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success), DebuggerStepThrough]
    internal unsafe static void c(atalawk* self)
    {
        bool incremented = false;
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            a((atalaa4k*)self, "The C++ module failed to load.\n");
            RuntimeHelpers.PrepareConstrainedRegions();
            // The increment and the flag are set inside a finally block of a constrained region,
            // which a thread abort cannot interrupt, so fm is raised exactly when incremented
            // becomes true and the catch blocks undo only an increment that really happened.
            try { } finally
            {
                Interlocked.Increment(ref fm);
                incremented = true;
            }
            d(self);
        }
        catch (Exception exception)
        {
            if (incremented)
            {
                a(self, exception);
            }
            a(ld((atalaa4k*)self), exception);
        }
        catch
        {
            if (incremented)
            {
                a(self, (Exception)null);
            }
            a(ld((atalaa4k*)self), (Exception)null);
        }
    }

    /// <summary>
    /// Gives self a fresh GCHandle through b(atalaa4k*) and returns it; a(atalawk*) below frees
    /// that handle.
    /// </summary>
    internal unsafe static atalawk* b(atalawk* self)
    {
        b((atalaa4k*)self);
        return self;
    }
    
    internal unsafe static void a(atalawk* self)
    {
        a((atalaa4k*)self);
    }
    
    /// <summary>
    /// Allocates a normal GCHandle with no target and stores its value as a 32-bit int in the first
    /// field; a(atalaa4k*, string) later sets the target, and a(atalaa4k*) frees it.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static atalaa4k* b(atalaa4k* self)
    {
        IntPtr handle = (IntPtr)GCHandle.Alloc(null);
        (*(int*)self) = (int)handle.ToPointer(); return self;
    }
    
    /// <summary>
    /// Frees the stored handle and zeroes the field; the field must hold a handle from
    /// b(atalaa4k*), since converting a zero IntPtr back to a GCHandle throws.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static void a(atalaa4k* self)
    {
        IntPtr pointer = new IntPtr(*(int*)self);
        GCHandle handle = (GCHandle)pointer; handle.Free();
        (*(int*)self) = 0;
    }

    /// <summary>
    /// Replaces the handle's target with message, so each call overwrites the previous message.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static atalaa4k* a(atalaa4k* self, string message)
    {
        IntPtr pointer = new IntPtr(*(int*)self); GCHandle handle = (GCHandle)pointer;
        handle.Target = message;
        return self;
    }

    /// <summary>
    /// Returns the handle's target as a string, or null when the target is null or not a string.
    /// </summary>
    internal unsafe static string ld(atalaa4k* self)
    {
        IntPtr pointer = new IntPtr(*(int*)self);
        GCHandle handle = (GCHandle)pointer;
        return handle.Target as string;
    }
    
    internal unsafe static void t()
    {
        a((delegate*<void>)(&s));
    }

    /// <summary>
    /// Calls x() only when the first w() check fails, then returns a fresh w() result, so the
    /// result reflects the state after x() has run.
    /// </summary>
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool p()
    {
        if (!w())
        {
            x();
        }
        return w();
    }

    /// <summary>
    /// When p() succeeds, allocates 128 unmanaged bytes, points f4 and f3 at them, sets f2 to 32
    /// (128 / 4 slots), and returns 1; otherwise returns 0. AllocHGlobal throws
    /// OutOfMemoryException rather than returning zero.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static int n()
    {
        bool expected = true;
        int result = 0;
        if (p() == expected)
        {
            IntPtr memory = Marshal.AllocHGlobal(128);
            f4 = (delegate*<void>*)memory.ToPointer();
            f3 = f4;
            f2 = 32u; result = 1;
        }
        return result;
    }

    /// <summary>
    /// Same allocation as n, for f1, f5 and fy, except that the result is 1 whether or not p()
    /// succeeded.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static int m()
    {
        bool expected = true;
        if (p() == expected)
        {
            IntPtr memory = Marshal.AllocHGlobal(128);
            f1 = (delegate*<void>*)memory.ToPointer();
            f5 = f1;
            fy = 32u;
        }
        return 1;
    }

    /// <summary>
    /// The field is zeroed before a(self, value) runs, so that call never sees a previous handle
    /// value.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static void b(atalaaqg* self, object value)
    {
        (*(int*)self) = 0;
        a(self, value);
    }
    
    /// <summary>
    /// The target is cast to ValueType, so a null target gives null, while a target that is not a
    /// value type makes the cast throw InvalidCastException.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static ValueType a(atalaaqg* self)
    {
        // A zero field means no handle, and null is returned; else the object the handle holds.
        uint handle = (uint)(*(int*)self);
        if (handle != 0u)
        {
            IntPtr pointer = new IntPtr(handle);
            return (ValueType)GCHandle.FromIntPtr(pointer).Target;
        }
        return null;
    }
    
    /// <summary>
    /// Returns the ModuleHandle of the module that defines atalabxe, which
    /// a(delegate*&lt;void*&gt;) uses to resolve tokens.
    /// </summary>
    [DebuggerStepThrough]
    internal static ModuleHandle k()
    {
        return typeof(atalabxe).Module.ModuleHandle;
    }
    
    /// <summary>
    /// Treats the numeric value of token, cut to 32 bits, as a method metadata token in that
    /// module, resolves it with ResolveMethodHandle and returns the native entry address from
    /// GetFunctionPointer; a token that does not name a method in the module makes
    /// ResolveMethodHandle throw.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static delegate*<void*> a(delegate*<void*> token)
    {
        ModuleHandle module = k();
        RuntimeMethodHandle method = module.ResolveMethodHandle((int)(void*)token);
        IntPtr address = method.GetFunctionPointer();
        return (delegate*<void*>)address.ToPointer();
    }
}
