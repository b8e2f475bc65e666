using System;
using System.Drawing;
using System.Drawing.Imaging;
using Atalasoft.Imaging.Memory;

namespace Atalasoft.Imaging {
	/// <summary>
	/// An image whose pixels sit in a System.Drawing.Bitmap, over its PixelMemory when it has one,
	/// so the codecs and printing can draw and read them.
	/// </summary>
	public class AtalaImage : IDisposable {
		Bitmap bitmap;
		PixelMemory memory;
		PixelFormat pixelFormat;
		Palette palette;
		Dpi resolution = new Dpi(96, 96, ResolutionUnit.DotsPerInch);

		public AtalaImage(PixelMemory memory, int width, int height, PixelFormat pixelFormat) {
			this.memory = memory;
			this.pixelFormat = pixelFormat;
			bitmap = new Bitmap(width, height, memory.Stride, ToGdi(pixelFormat), PixelMemory.PixelDataFromPixelMemory(memory));
			if(pixelFormat == PixelFormat.Pixel8bppGrayscale)
				Palette = Palette.Gray();
		}

		/// <summary>
		/// Takes over a bitmap that a decoder made; its resolution becomes the image's.
		/// </summary>
		internal AtalaImage(Bitmap bitmap) {
			this.bitmap = bitmap;
			pixelFormat = FromGdi(bitmap.PixelFormat);
			resolution = new Dpi(bitmap.HorizontalResolution, bitmap.VerticalResolution, ResolutionUnit.DotsPerInch);
		}

		public Size Size {
			get { return bitmap.Size; }
		}

		public int Width {
			get { return bitmap.Width; }
		}

		public int Height {
			get { return bitmap.Height; }
		}

		public PixelFormat PixelFormat {
			get { return pixelFormat; }
		}

		public Palette Palette {
			get { return palette; }
			set {
				palette = value;
				ColorPalette entries = bitmap.Palette;
				for(int i = 0; i < entries.Entries.Length && i < value.Count; i++)
					entries.Entries[i] = value.GetEntry(i);
				bitmap.Palette = entries;
			}
		}

		public Dpi Resolution {
			get { return resolution; }
			set {
				resolution = value;
				bitmap.SetResolution((float)value.X, (float)value.Y);
			}
		}

		/// <summary>
		/// The bitmap that holds the pixels, for drawing and encoding.
		/// </summary>
		public Bitmap ToBitmap() {
			return bitmap;
		}

		/// <summary>
		/// Flips the pixels in place: Vertical turns the image top to bottom, Horizontal left to right.
		/// </summary>
		public void Flip(FlipDirection direction) {
			bitmap.RotateFlip(direction == FlipDirection.Vertical ? RotateFlipType.RotateNoneFlipY : RotateFlipType.RotateNoneFlipX);
		}

		public void Dispose() {
			if(bitmap != null)
				bitmap.Dispose();
			bitmap = null;
			if(memory != null)
				memory.Dispose();
			memory = null;
		}

		static System.Drawing.Imaging.PixelFormat ToGdi(PixelFormat format) {
			switch(format) {
				case PixelFormat.Pixel1bppIndexed: return System.Drawing.Imaging.PixelFormat.Format1bppIndexed;
				case PixelFormat.Pixel4bppIndexed: return System.Drawing.Imaging.PixelFormat.Format4bppIndexed;
				case PixelFormat.Pixel8bppIndexed:
				case PixelFormat.Pixel8bppGrayscale: return System.Drawing.Imaging.PixelFormat.Format8bppIndexed;
				case PixelFormat.Pixel24bppBgr: return System.Drawing.Imaging.PixelFormat.Format24bppRgb;
				default: return System.Drawing.Imaging.PixelFormat.Format32bppArgb;
			}
		}

		static PixelFormat FromGdi(System.Drawing.Imaging.PixelFormat format) {
			switch(format) {
				case System.Drawing.Imaging.PixelFormat.Format1bppIndexed: return PixelFormat.Pixel1bppIndexed;
				case System.Drawing.Imaging.PixelFormat.Format4bppIndexed: return PixelFormat.Pixel4bppIndexed;
				case System.Drawing.Imaging.PixelFormat.Format8bppIndexed: return PixelFormat.Pixel8bppIndexed;
				case System.Drawing.Imaging.PixelFormat.Format24bppRgb: return PixelFormat.Pixel24bppBgr;
				default: return PixelFormat.Pixel32bppBgra;
			}
		}
	}
}
