namespace Atalasoft.Imaging.ImageSources {
	/// <summary>
	/// Keeps an acquired image so that it can be given again.
	/// </summary>
	public class FileReloader {
		AtalaImage image;

		public FileReloader(AtalaImage image) {
			this.image = image;
		}
	}
}
