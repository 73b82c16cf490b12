/*
 * Tests the raster path of Annotation on the 1200 by 1500 framed TIFF from Pages, whose black
 * frame sits 200 px in from each edge. Most tests annotate the page through settings, decode the
 * result and probe its pixels. Where the frame ends up shows where the original page landed, and
 * the dark share of a rectangle shows where the text or the logo went. The remaining tests call
 * ImageFunctions.AddWhiteSpace, AnnotateStamp.IsColor and SetParameters directly.
 */
using System.Drawing;
using FENRIZA.Shared.ImageManipulation;
using Xunit;

public class RasterTests
{
	/// <summary>
	/// Annotates the framed page with the defaults from Pages.Settings (text X) plus the given
	/// pairs, then decodes the resulting bytes.
	/// </summary>
	private static Bitmap Annotate(params string[] settings)
	{
		using (var annotation = new Annotation(Pages.FramedPage(), Pages.Settings(settings)))
			return Pages.Read(annotation.ApplyAnnotation());
	}

	[Theory]
	[InlineData(PageSide.TOP)]
	[InlineData(PageSide.BOTTOM)]
	[InlineData(PageSide.LEFT)]
	[InlineData(PageSide.RIGHT)]
	public void AnnotatingAddsAStripWithTheTextOnThatSide(PageSide side)
	{
		using (var result = Annotate("Anno_PageSideToApplyAnnotation", side.ToString(), "Anno_PreserveOriginalImageDimensions", "false"))
		{
			// Only one dimension grows, so the sum of both growths is the strip's depth. For
			// example, a LEFT strip that makes the page 1300 wide gives 100 + 0 = 100.
			int depth = result.Width - Pages.Width + result.Height - Pages.Height;
			Assert.True(depth > 20);
			var strip = side == PageSide.TOP ? new Rectangle(0, 0, result.Width, depth)
				: side == PageSide.BOTTOM ? new Rectangle(0, Pages.Height, result.Width, depth)
				: side == PageSide.LEFT ? new Rectangle(0, 0, depth, result.Height)
				: new Rectangle(Pages.Width, 0, depth, result.Height);
			// The strip must carry some dark text, but must be less than half dark.
			Assert.InRange(Pages.DarkShare(result, strip), 0.0001, 0.5);
			// the page's frame moved along with the strip
			int dx = side == PageSide.LEFT ? depth : 0, dy = side == PageSide.TOP ? depth : 0;
			// The frame line at 200 must have moved by the strip depth when the strip is on the
			// left or the top. The point 100 px in, still in the page's white margin, must stay
			// light.
			Assert.True(Pages.IsDark(result, 200 + dx, Pages.Height / 2 + dy));
			Assert.False(Pages.IsDark(result, 100 + dx, Pages.Height / 2 + dy));
		}
	}

	[Theory]
	[InlineData(PageSide.TOP)]
	[InlineData(PageSide.BOTTOM)]
	public void WithoutWhiteSpaceTheTextGoesOnThePageAsItIs(PageSide side)
	{
		// The page keeps its size on both sides. The text is expected inside the white 190 px
		// corner, which stops short of the frame at 200, and the frame must still be there.
		using (var result = Annotate("Anno_AddWhiteSpace", "false", "Anno_YLoc", "20", "Anno_PageSideToApplyAnnotation", side.ToString()))
		{
			Assert.Equal(new Size(Pages.Width, Pages.Height), result.Size);
			Assert.True(Pages.DarkShare(result, new Rectangle(0, 0, 190, 190)) > 0);
			Assert.True(Pages.IsDark(result, 200, Pages.Height / 2));
		}
	}

	/// <summary>
	/// A black logo before the text marks the start of the strip, which the rotation for the side
	/// and direction carries to one end.
	/// </summary>
	[Theory]
	[InlineData(PageSide.TOP, TextDirection.LEFT_TO_RIGHT, ImageLocation.BEFORETEXT, "start")]
	[InlineData(PageSide.TOP, TextDirection.RIGHT_TO_LEFT, ImageLocation.BEFORETEXT, "end")]
	[InlineData(PageSide.BOTTOM, TextDirection.LEFT_TO_RIGHT, ImageLocation.BEFORETEXT, "start")]
	[InlineData(PageSide.LEFT, TextDirection.TOP_TO_BOTTOM, ImageLocation.BEFORETEXT, "start")]
	[InlineData(PageSide.LEFT, TextDirection.BOTTOM_TO_TOP, ImageLocation.BEFORETEXT, "end")]
	[InlineData(PageSide.RIGHT, TextDirection.BOTTOM_TO_TOP, ImageLocation.BEFORETEXT, "end")]
	[InlineData(PageSide.TOP, TextDirection.LEFT_TO_RIGHT, ImageLocation.AFTERTEXT, "none")]
	public void TheLogoLandsWhereSideDirectionAndPositionPutIt(PageSide side, TextDirection direction, ImageLocation position, string logoAt)
	{
		using (var logo = new Bitmap(100, 100))
		using (var annotation = new Annotation(Pages.FramedPage(), Pages.Settings("Anno_PageSideToApplyAnnotation", side.ToString(),
			"Anno_AnnotationTextDirection", direction.ToString(), "Anno_PreserveOriginalImageDimensions", "false")))
		{
			using (var gfx = Graphics.FromImage(logo)) gfx.Clear(Color.Black);
			annotation.AddImageToAnnotation(logo, position);
			using (var result = Pages.Read(annotation.ApplyAnnotation()))
			{
				bool horizontal = side == PageSide.TOP || side == PageSide.BOTTOM;
				// depth is the strip's thickness, across is where the strip starts on the other
				// axis (a BOTTOM strip starts at y = 1500), and length runs along the strip.
				int depth = horizontal ? result.Height - Pages.Height : result.Width - Pages.Width;
				int across = side == PageSide.BOTTOM ? Pages.Height : side == PageSide.RIGHT ? Pages.Width : 0;
				int length = horizontal ? result.Width : result.Height;
				// the end squares of the strip, depth by depth, inset a little
				Rectangle Square(int along) => horizontal ? new Rectangle(along + 10, across + 10, depth - 20, depth - 20) : new Rectangle(across + 10, along + 10, depth - 20, depth - 20);
				// An end square that is more than 95% dark is taken to be the black logo. With
				// AFTERTEXT neither end may be that dark; with BEFORETEXT only the end named in
				// the row may be.
				double start = Pages.DarkShare(result, Square(0)), end = Pages.DarkShare(result, Square(length - depth));
				Assert.Equal(logoAt == "start", start > 0.95);
				Assert.Equal(logoAt == "end", end > 0.95);
			}
		}
	}

	/// <summary>Without white space the text and logo lie on the page, and removing them whites them out.</summary>
	[Theory]
	[InlineData(PageSide.TOP, true, false)]
	[InlineData(PageSide.LEFT, true, false)]
	[InlineData(PageSide.TOP, false, false)]
	[InlineData(PageSide.TOP, false, true)]
	public void RemovingGivesThePageBackWithoutTheStrip(PageSide side, bool whiteSpace, bool logo)
	{
		var settings = Pages.Settings("Anno_PreserveOriginalImageDimensions", "false", "Anno_PageSideToApplyAnnotation", side.ToString(),
			"Anno_AddWhiteSpace", whiteSpace.ToString(), "Anno_YLoc", "20");
		var logoImage = new Bitmap(60, 60);
		using (var gfx = Graphics.FromImage(logoImage)) gfx.Clear(Color.Black);
		byte[] annotated;
		using (var annotation = new Annotation(Pages.FramedPage(), settings))
		{
			if (logo) annotation.AddImageToAnnotation(logoImage, ImageLocation.BEFORETEXT);
			annotated = annotation.ApplyAnnotation();
		}

		using (var annotation = new Annotation(annotated, settings))
		{
			// Removal gets the same settings and the same logo that applying used.
			if (logo) annotation.AddImageToAnnotation(logoImage, ImageLocation.BEFORETEXT);
			using (var result = Pages.Read(annotation.RemoveAnnotation()))
			{
				Assert.Equal(new Size(Pages.Width, Pages.Height), result.Size);
				// The bands from 0 to 190 along the top and the left are the white margin outside
				// the frame, so any dark pixel there is left over from the strip or its text. The
				// frame must still be there on both of those sides.
				Assert.Equal(0, Pages.DarkShare(result, new Rectangle(0, 0, Pages.Width, 190)));
				Assert.Equal(0, Pages.DarkShare(result, new Rectangle(0, 0, 190, Pages.Height)));
				Assert.True(Pages.IsDark(result, 200, Pages.Height / 2));
				Assert.True(Pages.IsDark(result, Pages.Width / 2, 200));
			}
		}
	}

	/// <summary>
	/// A 100 px strip grows the page to 1200x1600 for TOP or BOTTOM and to 1300x1500 for LEFT.
	/// Preserving keeps the size at 1200x1500 and takes the 100 px off the page area instead; TOP
	/// then gives the page rectangle 0,100,1200,1400.
	/// </summary>
	[Theory]
	[InlineData(PageSide.TOP, false, 1200, 1600, 0, 100)]
	[InlineData(PageSide.BOTTOM, false, 1200, 1600, 0, 0)]
	[InlineData(PageSide.LEFT, false, 1300, 1500, 100, 0)]
	[InlineData(PageSide.RIGHT, true, 1200, 1500, 0, 0)]
	[InlineData(PageSide.TOP, true, 1200, 1500, 0, 100)]
	public void TheStripIsAddedBesideThePageOrWithinIt(PageSide side, bool preserve, int width, int height, int pageX, int pageY)
	{
		using (var page = new Bitmap(1200, 1500))
		{
			page.SetResolution(300, 300);
			using (var result = ImageFunctions.AddWhiteSpace(page, 100, side, preserve, out Rectangle pageRectangle, out string errors))
		{
			Assert.Equal("", errors);
			Assert.Equal(new Size(width, height), result.Size);
			int pageWidth = preserve && side == PageSide.RIGHT ? 1100 : 1200, pageHeight = preserve && side == PageSide.TOP ? 1400 : 1500;
				Assert.Equal(new Rectangle(pageX, pageY, pageWidth, pageHeight), pageRectangle);
			}
		}
	}

	[Fact]
	public void ColourIsSeenOnlyWhereThereIsSome()
	{
		using (var gray = new Bitmap(10, 10))
		using (var red = new Bitmap(10, 10))
		{
			using (var gfx = Graphics.FromImage(gray)) gfx.Clear(Color.Gray);
			using (var gfx = Graphics.FromImage(red)) gfx.Clear(Color.Gray);
			// One red pixel in the last corner is enough to count as colour, while null and an
			// all-gray image both count as none.
			red.SetPixel(9, 9, Color.Red);
			Assert.False(AnnotateStamp.IsColor(null));
			Assert.False(AnnotateStamp.IsColor(gray));
			Assert.True(AnnotateStamp.IsColor(red));
		}
	}

	[Fact]
	public void TheImagXpressSaveEndsInTheLicenceRefusal()
	{
		// The CCITT4 save through ImagXpress is expected to throw ImagXpressException here.
		using (var annotation = new Annotation(Pages.FramedPage()))
		using (var page = Pages.Read(Pages.FramedPage()))
			Assert.Throws<Accusoft.ImagXpressSdk.ImagXpressException>(() => annotation.SaveBitmapAsStreamwithCCITT4Compression_AsyncSafe(page));
	}

	[Fact]
	public void SettingsDropTheKeyPrefixAndSplitTheText()
	{
		// The text "one||two|three" must split into exactly three lines, so both || and | act as
		// separators. The side key has no Anno_ prefix but is still expected to take effect.
		using (var annotation = new Annotation(Pages.FramedPage(), Pages.Settings("Anno_Text", "one||two|three", "PageSideToApplyAnnotation", "LEFT", "Anno_AnnotationTextDirection", "")))
		{
			Assert.Equal(new[] { "one", "two", "three" }, annotation.AnnotationText);
			Assert.Equal(PageSide.LEFT, annotation.PageSideToApplyAnnotation);
			// the direction came first in key order, while the side was still TOP
			Assert.Equal(TextDirection.RIGHT_TO_LEFT, annotation.AnnotationTextDirection);
			// A key with a different prefix and a value that is not a PageSide is expected to put
			// the side back to TOP rather than keep LEFT.
			annotation.SetParameters(new System.Collections.Generic.SortedList<string, string> { { "Side_PageSideToApplyAnnotation", "MIDDLE" } });
			Assert.Equal(PageSide.TOP, annotation.PageSideToApplyAnnotation);
		}
	}
}
