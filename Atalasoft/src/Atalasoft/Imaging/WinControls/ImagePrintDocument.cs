using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("Atalasoft.Tests")]

namespace Atalasoft.Imaging.WinControls {
	/// <summary>
	/// Prints each image on a page of its own, within the margins.
	/// </summary>
	public class ImagePrintDocument : PrintDocument {
		ImageCollection images;
		int page;

		public ImagePrintDocument(ImageCollection images) {
			this.images = images;
		}

		public bool Center { get; set; }

		public PrintScaleMode ScaleMode { get; set; }

		protected override void OnBeginPrint(PrintEventArgs e) {
			page = 0;
			base.OnBeginPrint(e);
		}

		/// <summary>
		/// Draws the next image, clipped to the margins. With OriginAtMargins, .NET has moved the origin
		/// to the margins' corner; Mono's print controllers leave it at the page's, where MarginBounds
		/// is right.
		/// </summary>
		protected override void OnPrintPage(PrintPageEventArgs e) {
			base.OnPrintPage(e);
			AtalaImage image = images[page];
			RectangleF area = e.MarginBounds;
			if(OriginAtMargins && Type.GetType("Mono.Runtime") == null)
				area.Location = PointF.Empty;
			SizeF size = new SizeF((float)(image.Width * 100 / image.Resolution.X), (float)(image.Height * 100 / image.Resolution.Y));
			e.Graphics.SetClip(area);
			e.Graphics.DrawImage(image.ToBitmap(), Place(size, area, ScaleMode, Center));
			page++;
			e.HasMorePages = page < images.Count;
		}

		/// <summary>
		/// Where an image of the given size (hundredths of an inch) goes in the area.
		/// </summary>
		internal static RectangleF Place(SizeF size, RectangleF area, PrintScaleMode mode, bool center) {
			float fit = Math.Min(area.Width / size.Width, area.Height / size.Height);
			if(mode == PrintScaleMode.Fit || mode == PrintScaleMode.ShrinkOnly && fit < 1)
				size = new SizeF(size.Width * fit, size.Height * fit);
			else if(mode == PrintScaleMode.Stretch)
				size = area.Size;
			else if(mode == PrintScaleMode.Fill) {
				float fill = Math.Max(area.Width / size.Width, area.Height / size.Height);
				size = new SizeF(size.Width * fill, size.Height * fill);
			}
			PointF at = area.Location;
			if(center)
				at = new PointF(area.X + (area.Width - size.Width) / 2, area.Y + (area.Height - size.Height) / 2);
			return new RectangleF(at, size);
		}
	}
}
