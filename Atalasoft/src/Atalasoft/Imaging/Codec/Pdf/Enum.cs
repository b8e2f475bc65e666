/*
 * Option sets for PDF decoding: one color transformation mode, bit flags choosing which annotation
 * types are rendered, and a choice of page boundary box.
 */
using System;

namespace Atalasoft.Imaging.Codec.Pdf {
	public enum ColorTransformationMode {
		HighSpeed = 0
	}

	[FlagsAttribute]
	public enum AnnotationRenderSettings {
		None = 0x0,
		/// <summary>
		/// Ors all 25 single-bit annotation values from 0x1 up to 0x1000000, giving 2^25 - 1 =
		/// 0x1FFFFFF; a further bit such as 0x2000000 would not be included.
		/// </summary>
		RenderAll = 0x1FFFFFF,
		/// <summary>
		/// Has the same value 0 as None, so the two compare equal.
		/// </summary>
		RenderNone = 0x0,
		RenderWidgetAnnotation = 0x1000000,
		RenderWatermarkAnnotation = 0x800000,
		RenderUnderlineAnnotation = 0x400000,
		RenderTrapNetAnnotation = 0x200000,
		RenderTextAnnotation = 0x100000,
		RenderStrikeOutAnnotation = 0x80000,
		RenderSquigglyUnderlineAnnotation = 0x40000,
		RenderSquareAnnotation = 0x20000,
		RenderSoundAnnotation = 0x10000,
		RenderScreenAnnotation = 0x8000,
		RenderRubberStampAnnotation = 0x4000,
		RenderPrinterMarkAnnotation = 0x2000,
		RenderPopupAnnotation = 0x1000,
		RenderPolylineAnnotation = 0x800,
		RenderPolygonAnnotation = 0x400,
		RenderMovieAnnotation = 0x200,
		RenderLinkAnnotation = 0x100,
		RenderLineAnnotation = 0x80,
		RenderInkAnnotation = 0x40,
		RenderHighlightAnnotation = 0x20,
		RenderFreeTextAnnotation = 0x10,
		RenderFileAttachmentAnnotation = 0x8,
		RenderCircleAnnotation = 0x4,
		RenderCaretAnnotation = 0x2,
		Render3DAnnotation = 0x1
	}


	[FlagsAttribute]
	public enum PageBoundary
	{
		/// <summary>
		/// Values run 0 to 5 as plain numbers, not separate bits: BleedBox | CropBox is 1 | 2 = 3,
		/// which is Default, and ArtBox is 0.
		/// </summary>
		ArtBox = 0x0,
		BleedBox = 0x1,
		CropBox = 0x2,
		Default = 0x3,
		MediaBox = 0x4,
		TrimBox = 0x5,
	}
}
