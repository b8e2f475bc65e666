using System;

namespace Atalasoft.Imaging.ImageSources {
	/// <summary>
	/// A source of images taken one after another or by index. The images are not held: each
	/// acquire gives a new image that the caller disposes.
	/// </summary>
	public abstract class RandomAccessImageSource : IDisposable {
		public bool HasMoreImages() {
			return LowLevelHasMoreImages();
		}

		public AtalaImage AcquireNext() {
			return LowLevelAcquireNextImage().Image;
		}

		public AtalaImage Acquire(int index) {
			return LowLevelAcquire(index).Image;
		}

		public int TotalImages {
			get { return LowLevelTotalImages(); }
		}

		/// <summary>
		/// Starts again at the first image.
		/// </summary>
		public void Reset() {
			LowLevelReset();
		}

		public void Dispose() {
			LowLevelDispose();
		}

		protected abstract ImageSourceNode LowLevelAcquire(int index);
		protected abstract ImageSourceNode LowLevelAcquireNextImage();
		protected abstract void LowLevelDispose();
		/// <summary>
		/// Whether images held from before are dropped on Reset; this base holds none.
		/// </summary>
		protected abstract bool LowLevelFlushOnReset();
		protected abstract bool LowLevelHasMoreImages();
		protected abstract void LowLevelReset();
		protected abstract void LowLevelSkipNextImage();
		protected abstract int LowLevelTotalImages();
	}
}
