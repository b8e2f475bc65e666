using System.Collections.ObjectModel;

namespace Atalasoft.Imaging.WinControls {
	/// <summary>
	/// The images a WorkspaceViewer holds, one per frame of the file it opened.
	/// </summary>
	public class ImageCollection : Collection<AtalaImage> {
	}
}
