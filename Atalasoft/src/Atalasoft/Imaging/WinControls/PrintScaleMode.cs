namespace Atalasoft.Imaging.WinControls {
	/// <summary>
	/// How ImagePrintDocument sizes an image to the area within the margins.
	/// </summary>
	public enum PrintScaleMode {
		/// <summary>The image at its own size, from its resolution.</summary>
		None,
		/// <summary>As Fit, but only for an image larger than the area.</summary>
		ShrinkOnly,
		/// <summary>The largest size that keeps the image's proportions.</summary>
		Fit,
		/// <summary>The whole area, proportions not kept.</summary>
		Stretch,
		/// <summary>Covers the whole area with proportions kept; what lies outside is cut off.</summary>
		Fill
	}
}
