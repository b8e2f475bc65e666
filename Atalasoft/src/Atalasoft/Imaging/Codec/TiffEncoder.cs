using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using BitMiracle.LibTiff.Classic;

namespace Atalasoft.Imaging.Codec {
	/// <summary>
	/// Writes an image as a TIFF page through LibTiff.NET: a new file, or with Append one more page
	/// at the end of the TIFF already in the stream.
	/// </summary>
	public class TiffEncoder {
		TiffCompression compression;

		public TiffEncoder(TiffCompression compression) {
			this.compression = compression;
		}

		public bool Append { get; set; }

		public void Save(Stream stream, AtalaImage image, ProgressEventHandler progress) {
			Bitmap bitmap = image.ToBitmap();
			int bits = Image.GetPixelFormatSize(bitmap.PixelFormat);
			bool indexed = bits <= 8;
			int samples = indexed ? 1 : bits / 8;
			using(ClientStream client = new ClientStream(stream))
			using(Tiff tiff = Tiff.ClientOpen("image", Append ? "a" : "w", stream, client)) {
				tiff.SetField(TiffTag.IMAGEWIDTH, bitmap.Width);
				tiff.SetField(TiffTag.IMAGELENGTH, bitmap.Height);
				tiff.SetField(TiffTag.BITSPERSAMPLE, indexed ? bits : 8);
				tiff.SetField(TiffTag.SAMPLESPERPIXEL, samples);
				tiff.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG);
				tiff.SetField(TiffTag.ROWSPERSTRIP, tiff.DefaultStripSize(0));
				tiff.SetField(TiffTag.COMPRESSION, compression == TiffCompression.NoCompression ? Compression.NONE : Compression.LZW);
				tiff.SetField(TiffTag.XRESOLUTION, image.Resolution.X);
				tiff.SetField(TiffTag.YRESOLUTION, image.Resolution.Y);
				tiff.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH);
				tiff.SetField(TiffTag.SUBFILETYPE, FileType.PAGE);
				if(indexed) {
					tiff.SetField(TiffTag.PHOTOMETRIC, Photometric.PALETTE);
					ushort[][] map = { new ushort[1 << bits], new ushort[1 << bits], new ushort[1 << bits] };
					Color[] entries = bitmap.Palette.Entries;
					for(int i = 0; i < entries.Length && i < map[0].Length; i++) {
						map[0][i] = (ushort)(entries[i].R * 257);
						map[1][i] = (ushort)(entries[i].G * 257);
						map[2][i] = (ushort)(entries[i].B * 257);
					}
					tiff.SetField(TiffTag.COLORMAP, map[0], map[1], map[2]);
				} else {
					tiff.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB);
					if(samples == 4)
						tiff.SetField(TiffTag.EXTRASAMPLES, 1, new short[] { (short)ExtraSample.UNASSALPHA });
				}
				WriteRows(tiff, bitmap, (bitmap.Width * bits + 7) / 8, samples);
				tiff.WriteDirectory();
			}
		}

		/// <summary>
		/// Writes the rows as they lie in the bitmap, with blue and red swapped into TIFF's RGB order.
		/// </summary>
		static void WriteRows(Tiff tiff, Bitmap bitmap, int rowBytes, int samples) {
			BitmapData data = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), ImageLockMode.ReadOnly, bitmap.PixelFormat);
			try {
				byte[] row = new byte[rowBytes];
				for(int y = 0; y < bitmap.Height; y++) {
					System.Runtime.InteropServices.Marshal.Copy(data.Scan0 + y * data.Stride, row, 0, rowBytes);
					for(int x = 0; samples >= 3 && x < rowBytes; x += samples) {
						byte blue = row[x];
						row[x] = row[x + 2];
						row[x + 2] = blue;
					}
					tiff.WriteScanline(row, y);
				}
			} finally {
				bitmap.UnlockBits(data);
			}
		}

		/// <summary>
		/// The stream as LibTiff.NET sees it. Closing the TIFF leaves the caller's stream open. LibTiff.NET
		/// reads the stream too (its header; when appending, its pages): a stream opened write-only, as
		/// ConvertToTiff opens its file, is read through a second, read-only handle on its file.
		/// </summary>
		class ClientStream : TiffStream, System.IDisposable {
			Stream reader;

			public ClientStream(Stream stream) {
				if(!stream.CanRead)
					reader = new FileStream(((FileStream)stream).Name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
			}

			public override int Read(object clientData, byte[] buffer, int offset, int count) {
				if(reader == null)
					return base.Read(clientData, buffer, offset, count);
				Stream stream = (Stream)clientData;
				stream.Flush();
				reader.Position = stream.Position;
				int read = reader.Read(buffer, offset, count);
				stream.Position += read;
				return read;
			}

			public override void Close(object clientData) {
				((Stream)clientData).Flush();
			}

			public void Dispose() {
				if(reader != null)
					reader.Dispose();
			}
		}
	}
}
