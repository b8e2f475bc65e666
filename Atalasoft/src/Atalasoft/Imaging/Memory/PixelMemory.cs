using System;
using System.Runtime.InteropServices;

namespace Atalasoft.Imaging.Memory {
	/// <summary>
	/// One contiguous block of unmanaged memory holding an image's rows.
	/// </summary>
	public class PixelMemory : IDisposable {
		IntPtr data;
		int height, stride;

		internal PixelMemory(long size, int height, int stride) {
			data = Marshal.AllocHGlobal((IntPtr)Math.Max(size, (long)height * stride));
			this.height = height;
			this.stride = stride;
		}

		public int Height {
			get { return height; }
		}

		public int Stride {
			get { return stride; }
		}

		public static IntPtr PixelDataFromPixelMemory(PixelMemory memory) {
			return memory.data;
		}

		/// <summary>
		/// This memory is always one block; the call throws only when it has been released.
		/// </summary>
		public static void ThrowOnNonContiguous(PixelMemory memory) {
			if(memory.data == IntPtr.Zero)
				throw new InvalidOperationException("The pixel memory is not one contiguous block.");
		}

		public void Dispose() {
			if(data != IntPtr.Zero)
				Marshal.FreeHGlobal(data);
			data = IntPtr.Zero;
		}
	}

	public class PixelMemoryFactoryParameters {
		internal long Size;
		internal int Rows, Stride;

		public PixelMemoryFactoryParameters(long size, int rows, int stride, int alignment, bool contiguous) {
			Size = size;
			Rows = Math.Abs(rows);
			Stride = stride;
		}
	}

	public class PixelMemoryFactory {
		static readonly PixelMemoryFactory factory = new PixelMemoryFactory();

		public static PixelMemoryFactory Factory {
			get { return factory; }
		}

		public PixelMemory Allocate(PixelMemoryFactoryParameters parameters) {
			return new PixelMemory(parameters.Size, parameters.Rows, parameters.Stride);
		}
	}

	public abstract class ResourceReleaser<T> : IDisposable {
		protected T resource;

		protected ResourceReleaser(T resource) {
			this.resource = resource;
		}

		public virtual void Dispose() {
		}
	}

	/// <summary>
	/// Holds the memory while its pixels are written; unmanaged memory never moves, so nothing is
	/// pinned.
	/// </summary>
	public class PixelMemoryLocker : ResourceReleaser<PixelMemory> {
		public PixelMemoryLocker(PixelMemory memory) : base(memory) {
		}
	}
}
