// The native types Module1 names, whose native half is not in the sources.
using System;

/// <summary>
/// Empty structs with no fields; several of them, such as atalabpm, atalawk, atalagx and atalaaqg,
/// serve only as pointee types in Module1's signatures, so no layout is visible from C#.
/// </summary>
internal struct atalaa2g { }
internal struct atalaa4k { }
internal struct atalaa5q { }
internal struct atalaa9b { }
internal struct atalaafr { }
internal struct atalaahr { }
internal struct atalaaj5 { }
internal struct atalaajz { }
internal struct atalaapk { }
internal struct atalaaqg { }
internal struct atalaaue { }
internal struct atalaaur { }
internal struct atalab0n { }
internal struct atalab2b { }
internal struct atalabdk { }
internal struct atalabdr { }
internal struct atalabf6 { }
internal struct atalabh9 { }
internal struct atalabl3 { }
internal struct atalabox { }
internal struct atalabpm { }
internal struct atalabw8 { }
internal struct atalabxe { }
internal struct atalabyb { }
internal struct atalabym { }
internal struct atalagx { }
internal struct atalao2 { }
internal struct atalasw { }
internal struct atalawk { }

internal struct atalabq6
{
    internal enum a { }
}

/// <summary>
/// Every call to a returns the same object, made once when the class is first used, so every caller
/// that locks on it shares one lock.
/// </summary>
internal static class atalab0t
{
    static readonly object l = new object();

    internal static object a()
    {
        return l;
    }
}

internal static unsafe class atalaaq1
{
    /// <summary>
    /// Copies as many bytes as fit in both buffers and returns that count; with destinationSize 8
    /// and sourceSize 12 it copies 8 and returns 8, and the count can never exceed destinationSize.
    /// </summary>
    internal static int a(IntPtr destination, int destinationSize, IntPtr source, int sourceSize)
    {
        int count = Math.Min(destinationSize, sourceSize);
        Buffer.MemoryCopy((void*)source, (void*)destination, destinationSize, count);
        return count;
    }
}
