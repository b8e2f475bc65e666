/*
 * Holds small value types for the imaging code: pixel formats, resolution, flip directions, colour
 * palettes and row-stride arithmetic. Dpi is an immutable pair of resolutions with a unit. Palette
 * is a fixed-size colour table.
 */
using System.Drawing;

namespace Atalasoft.Imaging {
	public enum PixelFormat {
		Pixel1bppIndexed,
		Pixel4bppIndexed,
		Pixel8bppIndexed,
		Pixel8bppGrayscale,
		Pixel24bppBgr,
		Pixel32bppBgra
	}

	public enum ResolutionUnit {
		DotsPerInch
	}

	public enum FlipDirection {
		Horizontal,
		Vertical
	}

	public struct Dpi {
		double x, y;
		ResolutionUnit units;

		public Dpi(double x, double y, ResolutionUnit units) {
			this.x = x;
			this.y = y;
			this.units = units;
		}

		public double X {
			get { return x; }
		}
		public double Y {
			get { return y; }
		}
		public ResolutionUnit Units {
			get { return units; }
		}
	}

	public class Palette {
		Color[] entries;

		public Palette(int count) {
			entries = new Color[count];
		}

		internal static Palette Gray() {
			// Entry i is (i, i, i), so 0 is black and 255 is white; AtalaImage sets this palette
			// for 8-bit grayscale.
			Palette gray = new Palette(256);
			for(int i = 0; i < 256; i++)
				gray.SetEntry(i, Color.FromArgb(i, i, i));
			return gray;
		}

		public int Count {
			get { return entries.Length; }
		}

		public void SetEntry(int index, Color color) {
			entries[index] = color;
		}

		public Color GetEntry(int index) {
			return entries[index];
		}

		/// <summary>
		/// True when every entry has equal red, green and blue.
		/// </summary>
		public bool IsGray() {
			// An empty palette passes, so it counts as gray.
			foreach(Color c in entries)
				if(c.R != c.G || c.G != c.B)
					return false;
			return true;
		}
	}

	public static class PixelFormatUtilities {
		/// <summary>
		/// Bytes in one row, padded to a multiple of four as in a DIB.
		/// </summary>
		public static int RowStride(int bitsPerPixel, int width) {
			// Worked in long so bitsPerPixel * width cannot overflow; for example, 24 bits * 3
			// pixels = 72 bits, and (72 + 31) / 32 * 4 = 12 bytes, where 9 are pixel data.
			return (int)((((long)bitsPerPixel * width) + 31) / 32 * 4);
		}
	}
}
