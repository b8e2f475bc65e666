/*
 * Applies a stored flip direction to an image, changing its pixels in place.
 */
namespace Atalasoft.Imaging.ImageProcessing.Transforms {
	public class FlipCommand {
		FlipDirection direction;

		public FlipCommand(FlipDirection direction) {
			this.direction = direction;
		}

		public void Apply(AtalaImage image) {
			image.Flip(direction);
		}
	}
}
