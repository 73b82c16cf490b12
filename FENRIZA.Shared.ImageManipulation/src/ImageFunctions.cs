using System;
using System.Drawing;

namespace FENRIZA.Shared.ImageManipulation
{
	public static class ImageFunctions
	{
		/// <summary>
		/// The page with a blank strip of the given depth on the given side. The page grows by the
		/// strip, or keeps its size and is scaled into the rest when preserving dimensions.
		/// imageRectangle tells where the page now lies; errors is empty on success.
		/// </summary>
		public static Image AddWhiteSpace(Image image, int depth, PageSide side, bool preserveDimensions, out Rectangle imageRectangle, out string errors)
		{
			imageRectangle = new Rectangle(0, 0, image.Width, image.Height);
			errors = string.Empty;
			try
			{
				bool vertical = side == PageSide.TOP || side == PageSide.BOTTOM;
				bool horizontal = side == PageSide.LEFT || side == PageSide.RIGHT;
				int width = image.Width + (horizontal && !preserveDimensions ? depth : 0);
				int height = image.Height + (vertical && !preserveDimensions ? depth : 0);
				int pageWidth = horizontal && preserveDimensions ? image.Width - depth : image.Width;
				int pageHeight = vertical && preserveDimensions ? image.Height - depth : image.Height;
				imageRectangle = new Rectangle(side == PageSide.LEFT ? depth : 0, side == PageSide.TOP ? depth : 0, pageWidth, pageHeight);

				var result = new Bitmap(width, height);
				result.SetResolution(image.HorizontalResolution, image.VerticalResolution);
				using (Graphics gfx = Graphics.FromImage(result))
				{
					gfx.FillRectangle(Brushes.White, 0, 0, width, height);
					gfx.DrawImage(image, imageRectangle);
				}
				return result;
			}
			catch (Exception ex)
			{
				errors = ex.Message;
				return null;
			}
		}
	}
}
