/*
 * Stamps lines of text, optionally with a logo image, onto a raster page or onto the pages of a
 * PDF, and can also blank out a strip that was stamped before. For rasters the constructor writes
 * the input to a temp file and redraws it onto a 300 DPI bitmap. ApplyAnnotation then measures the
 * text, sizes a strip, optionally adds white space to the page, renders text and logo into a
 * separate bitmap, rotates it for side placement and draws it into the strip before encoding a
 * TIFF. For PDFs the bytes stay in _imageBytes, and ABCpdf documents are rotated, padded,
 * transformed and written page by page. SetParameters runs before the raster setup because IsPDF
 * decides whether a bitmap is built at all. Dispose releases the bitmaps and then deletes the temp
 * files.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Drawing.Imaging;
using Accusoft.ImagXpressSdk;
using System.Text;
using System.Windows.Media.Imaging;
using ABCpdf11 = WebSupergoo.ABCpdf11;
namespace FENRIZA.Shared.ImageManipulation
{
	public partial class Annotation : IDisposable
	{
		/// <summary>
		/// APPLY draws text in the chosen colour; REMOVE makes GetBackgroundBrush return white and
		/// GetForegroundBrush return transparent, so the same drawing path paints only a white
		/// strip.
		/// </summary>
		private enum AnnotationMode
		{
			APPLY,
			REMOVE
		};

		#region Private Members

		/// <summary>
		/// Temp path that receives the raw input bytes so the page can be loaded with
		/// Image.FromFile. GDI+ keeps such a file open while the image lives, which is why Dispose
		/// disposes OriginalImage before deleting this file.
		/// </summary>
		private string imageTempFileName = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName());
		/// <summary>
		/// Multiplier applied to pixel offsets and logo dimensions before they are used as PDF
		/// coordinates; for example an XLoc of 100 becomes 24 and a 200 pixel wide logo becomes 48.
		/// </summary>
		private const double PDFDPI = .24;
		// ImagXpress runtime unlock codes
		private const int ImagXpressUnlockCode1 = 0;
		private const int ImagXpressUnlockCode2 = 0;
		private const int ImagXpressUnlockCode3 = 0;
		private const int ImagXpressUnlockCode4 = 0;
		/// <summary>
		/// Input bytes as passed to the byte[] constructor; the PDF paths read them directly, while
		/// the raster path works from the bitmap built in SetImageToReceiveAnnotation.
		/// </summary>
		private byte[] _imageBytes;
		/// <summary>
		/// Working copy of the page at 300 DPI; every raster rectangle, offset and strip size is
		/// computed against its width and height.
		/// </summary>
		Bitmap ImageToReceiveAnnotation { get; set; }
		/// <summary>
		/// The page as first decoded from the temp file; its pixel format steers TIFF output in
		/// SaveBitmapAsStreamWithCompression_AsyncSafe, and its size is used when removal preserves
		/// dimensions.
		/// </summary>
		System.Drawing.Image OriginalImage;
		#endregion

		#region Public Properties
		#region Core
		/// <summary>
		/// One entry per printed line. The raster path draws each string as stored, while
		/// GetPDFAnnotation joins them with &lt;BR&gt; and replaces {x} and {xx} per page.
		/// </summary>
		public List<string> AnnotationText { get; set; }
		/// <summary>
		/// Point size before scaling by fontAdjustment; 12 on a 200 DPI source becomes 18 points on
		/// the 300 DPI working bitmap.
		/// </summary>
		public int AnnotationFontSize { get; set; }
		public string AnnotationFontName { get; set; }
		/// <summary>
		/// Colour name matched case-insensitively by GetBrush, with unknown names drawn black; any
		/// value other than empty or black also switches drawing to nearest-neighbour interpolation
		/// and lets colour output be kept.
		/// </summary>
		public string AnnotationTextColor { get; set; }
		/// <summary>
		/// True adds a blank strip to the page to hold the text; false draws the strip over the
		/// existing page content at the configured offsets.
		/// </summary>
		public bool AddWhiteSpace { get; set; }
		/// <summary>
		/// With white space, true places the strip inside the original page bounds (SetWorkingRec
		/// puts a bottom strip at Height minus strip), while false places it just past the original
		/// edge.
		/// </summary>
		public bool PreserveOriginalImageDimensions { get; set; }
		annoImageRequestLocation Location { get; set; }

		/* Properties Added for new Annotations */
		public PageSide PageSideToApplyAnnotation { get; set; }
		/// <summary>
		/// When supplied through SetParameters, a missing or unrecognised value falls back to a
		/// default chosen from the page side at that moment.
		/// </summary>
		public TextDirection AnnotationTextDirection { get; set; }
		System.Drawing.Image AnnotationImage { get; set; }
		ImageLocation AnnotationImagePosition { get; set; }
		decimal AnnotationImageHeight { get; set; }
		/// <summary>
		/// Offsets in pixels of the 300 DPI working image for rasters; on PDFs they are scaled by
		/// PDFDPI before use.
		/// </summary>
		int XLoc { get; set; }
		int YLoc { get; set; }
		/// <summary>
		/// Set to 300 by SetImageToReceiveAnnotation and then read back from the bitmap's
		/// resolution.
		/// </summary>
		int TargetVerticalDPI { get; set; }
		int OriginalVerticalDPI { get; set; }
		int OriginalHorizontalDPI { get; set; }
		/// <summary>
		/// Thickness in pixels of the text strip, as computed by DPIToAdd for the current text and
		/// logo.
		/// </summary>
		int annotationHeight_DPI { get; set; }
		/// <summary>
		/// Always at least 1 on the raster path: the larger of original DPI over 300 or 300 over
		/// original DPI.
		/// </summary>
		decimal fontAdjustment { get; set; }
		bool IsPDF { get; set; }
		/// <summary>
		/// One-based page to stamp; zero or any negative value selects every page.
		/// </summary>
		int PDFPage { get; set; }
		bool RetainReceivedImageFormat { get; set; }
		/// <summary>
		/// Checked only in the apply loop of ApplyAnnotationPDF, where pages after the first are
		/// skipped.
		/// </summary>
		bool ImprintStampFirstPageOnly { get; set; }
		#endregion

		#region Local Variables
		//** For Remove operations **//
		AnnotationMode Mode = AnnotationMode.APPLY;
		/// <summary>
		/// Receives the out rectangle from ImageFunctions.AddWhiteSpace during raster stamping.
		/// </summary>
		Rectangle ImageRectangle = new Rectangle(0, 0, 0, 0);
		
		/// <summary>
		/// Temp path for logo bytes given to AddImageToAnnotation(byte[]); Dispose deletes it only
		/// if it exists.
		/// </summary>
		string annoImageTempFileName = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName());
		#endregion

		#endregion

		#region Constructor
		/// <summary>
		/// Primary Consructor
		/// </summary>
		/// <param name="imageBytes"></param>
		/// <param name="annotationSettings"></param>
		public Annotation(byte[] imageBytes, SortedList<string, string> annotationSettings = null)
		{
			//Perform Initial Settings Actions
			_imageBytes = imageBytes;
			OriginalVerticalDPI = 0;
			OriginalHorizontalDPI = 0;
			// SetDefaults must come before SetParameters so caller settings overwrite the
			// defaults, and both must come before the image setup because IsPDF decides whether
			// the bytes are decoded as a raster.
			SetDefaults();
			SetParameters(annotationSettings);

			if (!IsPDF)
				SetImageToReceiveAnnotation(imageBytes); // put the bytes into the buffer

			// ApplyAnnotation overwrites this with its locale argument.
			Location = annoImageRequestLocation.WindowsClient;
		}

		/// <summary>
		/// Constructor using bitmap
		/// </summary>
		/// <param name="imageToAnnotate"></param>
		/// <param name="annotationSettings"></param>
		public Annotation(System.Drawing.Image imageToAnnotate, SortedList<string, string> annotationSettings = null)
		{
			//Perform Initial Settings Actions
			OriginalVerticalDPI = 0;
			OriginalHorizontalDPI = 0;
			SetDefaults();
			SetParameters(annotationSettings);
			// setup the image..
			if (!IsPDF)
			{
				// The image is re-encoded in its own RawFormat so it follows the same temp-file
				// path as the byte[] constructor; this constructor leaves _imageBytes unset.
				using (MemoryStream ms = new MemoryStream())
				{
					imageToAnnotate.Save(ms, imageToAnnotate.RawFormat);
					SetImageToReceiveAnnotation(ms.ToArray()); // put the bytes into the buffer
				}
			}

			Location = annoImageRequestLocation.WindowsClient;
		}
		#endregion

		#region Overrides
		/// <summary>
		/// Normalises the page to 300 DPI while keeping its physical size. Example: 1700x2200
		/// pixels at 200 DPI is 8.5x11 inches, giving 2550x3300 pixels and fontAdjustment 300/200 =
		/// 1.5. A 600 DPI source also gives an adjustment of 2 rather than 0.5, because the larger
		/// DPI is always divided by the smaller.
		/// </summary>
		void SetImageToReceiveAnnotation(byte[] imagebytes)
		{
			System.IO.File.WriteAllBytes(imageTempFileName, imagebytes);

			this.OriginalImage = System.Drawing.Image.FromFile(imageTempFileName);
			this.TargetVerticalDPI = 300;
			int newWidth = 0;
			int newHeight = 0;
			// Only when both axes are already 300 is the image copied at its native size; a
			// 300x150 DPI image goes through the rescaling branch.
			if (this.OriginalImage.HorizontalResolution == 300 && this.OriginalImage.VerticalResolution == 300)
			{
				newWidth = this.OriginalImage.Width;
				newHeight = this.OriginalImage.Height;
				fontAdjustment = 1;
			}
			else
			{
				this.OriginalHorizontalDPI = Convert.ToInt32(this.OriginalImage.HorizontalResolution);
				this.OriginalVerticalDPI = Convert.ToInt32(this.OriginalImage.VerticalResolution);
				// The ratios are the page size in inches; a resolution reported as 0 makes these
				// divisions throw DivideByZeroException.
				decimal widthRatio = (decimal)this.OriginalImage.Width / (decimal)this.OriginalHorizontalDPI;
				decimal heightRatio = (decimal)this.OriginalImage.Height / (decimal)this.OriginalVerticalDPI;

				// calculate the new height and width based on the default inch size of 300 DPI.
				newWidth = (int)(widthRatio * 300m);
				// The cast truncates, so 8.333 inches gives 2499 pixels, not 2500.
				newHeight = (int)(heightRatio * 300m);
				// Only vertical DPI feeds the font scale, so a source with unequal axis
				// resolutions scales fonts by its vertical ratio alone.
				fontAdjustment = OriginalVerticalDPI > TargetVerticalDPI ? (decimal)OriginalVerticalDPI / TargetVerticalDPI : (decimal)TargetVerticalDPI / OriginalVerticalDPI;
			}
			// set up a new bitmap that we'll create graphically from the original
			this.ImageToReceiveAnnotation = new Bitmap(newWidth, newHeight);
			// Set the resolution to 300DPI..
			this.ImageToReceiveAnnotation.SetResolution(300, 300);
			// now we have a working DPI 
			this.TargetVerticalDPI = Convert.ToInt32(this.ImageToReceiveAnnotation.VerticalResolution);
			Rectangle targetRec = new Rectangle(new Point(0, 0), new Size(ImageToReceiveAnnotation.Width, ImageToReceiveAnnotation.Height));
			using (System.Drawing.Graphics gfx = System.Drawing.Graphics.FromImage(this.ImageToReceiveAnnotation))
			{
				// The white fill comes first so any transparent parts of the source end up white
				// rather than transparent in the working bitmap.
				gfx.FillRectangle(Brushes.White, targetRec);
				gfx.InterpolationMode = InterpolationMode.HighQualityBicubic;
				gfx.DrawImage(OriginalImage, 0, 0, newWidth, newHeight);
			}
		}

		/// <summary>
		/// Baseline values applied by both constructors before SetParameters can override them.
		/// </summary>
		private void SetDefaults()
		{
			this.XLoc = 0;
			this.YLoc = 0;
			this.AnnotationFontSize = 12;
			this.AnnotationFontName = "Times New Roman";
			this.AnnotationTextColor = "Black";
			this.AddWhiteSpace = true;
			this.PreserveOriginalImageDimensions = true;
			this.PageSideToApplyAnnotation = PageSide.TOP;
			this.AnnotationTextDirection = TextDirection.LEFT_TO_RIGHT;
		}
		#endregion

		#region Public Members
		/// <summary>
		/// A null or empty array leaves the current logo and position untouched. The logo is loaded
		/// from a temp file that stays open until the image is disposed, so Dispose disposes
		/// AnnotationImage before deleting the file.
		/// </summary>
		public void AddImageToAnnotation(byte[] annoImage, ImageLocation loc)
		{
			if (annoImage != null && annoImage.Length > 0)
			{
				System.IO.File.WriteAllBytes(annoImageTempFileName, annoImage);
				this.AnnotationImage = System.Drawing.Image.FromFile(annoImageTempFileName);
				this.AnnotationImagePosition = loc;
			}
		}

		/// <summary>
		/// The copy is loaded from a fresh MemoryStream that is never closed, because GDI+ needs
		/// the source stream for as long as the image is used.
		/// </summary>
		public void AddImageToAnnotation(System.Drawing.Image annotationimage, ImageLocation loc)
		{
			using (MemoryStream ms = new MemoryStream())
			{
				annotationimage.Save(ms, annotationimage.RawFormat);
				AnnotationImage = System.Drawing.Image.FromStream(new MemoryStream(ms.ToArray()));
			}
			this.AnnotationImagePosition = loc;
		}

		/// <summary>
		/// The named file stays in use by GDI+ until Dispose releases AnnotationImage.
		/// </summary>
		public void AddImageToAnnotation(string fileName, ImageLocation loc)
		{
			this.AnnotationImage = System.Drawing.Image.FromFile(fileName);
			this.AnnotationImagePosition = loc;
		}

		/// <summary>
		/// This could be the only annotation function you'll interact with publically
		/// The properties are all initialized with defaults in the contstructor,
		/// but can be overriden with this function.
		/// 
		/// Just create a new sorted list <string,string>
		/// the keys must be the same as the public properties you want to override
		/// the values are self-descriptive. 
		/// AnnotationTextColor is used to build a brush prior to drawing on an Im
		/// </summary>
		/// <param name="annotationSettings"></param>
		public void SetParameters(SortedList<string, string> annotationSettings)
		{
			// A null list changes nothing; keys that match no case are ignored silently.
			if (annotationSettings != null)
			{
				foreach (KeyValuePair<string, string> item in annotationSettings)
				{
					// Everything up to and including the first underscore is dropped, so
					// "Anno_FontSize" becomes "FontSize"; a key with no underscore gives IndexOf
					// -1 + 1 = 0 and is used whole.
					string pname = item.Key.Substring(item.Key.IndexOf("_") + 1);
					switch (pname)
					{
						case "XLoc":
							int xloc = 0;
							// Each TryParse guard leaves the previous value in place when the text
							// does not parse.
							if (Int32.TryParse(item.Value, out xloc))
								this.XLoc = xloc;
							break;
						case "YLoc":
							int yloc = 0;
							if (Int32.TryParse(item.Value, out yloc))
								this.YLoc = yloc;
							break;
						case "Text":
							// The separator string becomes two identical '|' characters, so every
							// single bar splits and empties are dropped: "A||B|C" gives A, B and
							// C.
							string[] txt = item.Value.Split("||".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
							this.AnnotationText = txt.ToList();
							break;
						case "FontSize":
							int fsize = 0;
							if (Int32.TryParse(item.Value, out fsize))
								this.AnnotationFontSize = fsize;
							break;
						case "FontName":
							this.AnnotationFontName = item.Value;
							break;
						case "TextColor":
							this.AnnotationTextColor = item.Value;
							break;
						case "AddWhiteSpace":
							bool white = false;
							if (bool.TryParse(item.Value, out white))
								this.AddWhiteSpace = white;
							break;
						case "PreserveOriginalImageDimensions":
							bool pod = false;
							if (bool.TryParse(item.Value, out pod))
								this.PreserveOriginalImageDimensions = pod;
							break;
						case "PageSideToApplyAnnotation":
							// Resetting to TOP first means an invalid or empty value yields TOP
							// rather than keeping an earlier setting; Enum.IsDefined on a string
							// is case-sensitive, so "left" also yields TOP.
							this.PageSideToApplyAnnotation = PageSide.TOP;
							if (!string.IsNullOrEmpty(item.Value) && Enum.IsDefined(typeof(PageSide), item.Value))
								this.PageSideToApplyAnnotation = (PageSide)Enum.Parse(typeof(PageSide), item.Value);
							break;
						case "AnnotationTextDirection":
							// The default depends on the side already set. SortedList enumerates
							// in key order, so with a shared prefix this key is handled before
							// PageSideToApplyAnnotation and sees the side from defaults or an
							// earlier call.
							if (PageSideToApplyAnnotation == PageSide.TOP || PageSideToApplyAnnotation == PageSide.BOTTOM)
								this.AnnotationTextDirection = TextDirection.RIGHT_TO_LEFT;
							else
								this.AnnotationTextDirection = TextDirection.TOP_TO_BOTTOM;
							if (!string.IsNullOrEmpty(item.Value) && Enum.IsDefined(typeof(TextDirection), item.Value))
								this.AnnotationTextDirection = (TextDirection)Enum.Parse(typeof(TextDirection), item.Value);
							break;
						case "AnnotationImageHeight":
							decimal imageheight = 0;
							if (decimal.TryParse(item.Value, out imageheight))
								this.AnnotationImageHeight = imageheight;
							break;
						case "AnnotationImagePosition":
							// As with the page side, a bad value resets the position to BEFORETEXT
							// instead of keeping the previous choice.
							this.AnnotationImagePosition = ImageLocation.BEFORETEXT;
							if (!string.IsNullOrEmpty(item.Value) && Enum.IsDefined(typeof(ImageLocation), item.Value))
								this.AnnotationImagePosition = (ImageLocation)Enum.Parse(typeof(ImageLocation), item.Value);
							break;
						case "RetainReceivedImageFormat":
							bool b = false;
							if (!string.IsNullOrEmpty(item.Value) && bool.TryParse(item.Value, out b))
								this.RetainReceivedImageFormat = b;
							break;
						case "IsPDF":
							bool isPdf;
							if (!string.IsNullOrEmpty(item.Value) && bool.TryParse(item.Value, out isPdf))
								this.IsPDF = isPdf;
							break;
						case "PDFPage":
							int pdfPage;
							if (!string.IsNullOrEmpty(item.Value) && int.TryParse(item.Value, out pdfPage))
								this.PDFPage = pdfPage;
							break;

						case "ImprintStampFirstPageOnly":
							bool imprintStampFirstPageOnly = false;
							if (!string.IsNullOrEmpty(item.Value) && bool.TryParse(item.Value, out imprintStampFirstPageOnly))
								this.ImprintStampFirstPageOnly = imprintStampFirstPageOnly;
							break;
						default:
							break;
					}
				}
			}
		}

		/// <summary>
		/// Error text from either path is discarded; callers only see null bytes when the PDF path
		/// fails, while the raster path lets exceptions escape.
		/// </summary>
		public byte[] RemoveAnnotation()
		{
			string haserrors = string.Empty;
			if (this.IsPDF)
				return this.RemoveAnnotationPDF(out haserrors);
			else
				return this.RemoveAnnotation(out haserrors);
		}

		/// <summary>
		/// 
		/// IF YOU WANT TO REMOVE ANNOTATIONS - SEE THE FUNCTION CALLED REMOVEANNOTATIONS
		/// 
		/// This is the standalone function used to actually call the annotation
		/// use the setparameters method before invoking the function to make your changes to the defaults
		/// </summary>
		/// <returns></returns>
		public byte[] ApplyAnnotation(int locale = 1)
		{
			// The integer is cast to the enum without a range check, and the PDF or raster path is
			// picked only from IsPDF.
			this.Location = (annoImageRequestLocation)locale;
			string haserrors;
			if (this.IsPDF)
			{
				return this.ApplyAnnotationPDF(this.AnnotationText, out haserrors);
			}
			else
				return this.ApplyAnnotation(this.AnnotationText, out haserrors);
		}
		/// <summary>
		/// Allows replacement of page numbers {x} and count {xx}
		/// </summary>
		/// <param name="annotationText"></param>
		/// <param name="page"></param>
		/// <param name="pageCount"></param>
		/// <returns></returns>
		public static string ReplaceAnnotationPageNumbers(string annotationText, int page, int pageCount)
		{
			// Example: "Page {x} of {xx}" with page 2 and count 5 gives "Page 2 of 5"; "{xx}" does
			// not contain "{x}", so the first Replace leaves it intact.
			return annotationText.Replace("{x}", page.ToString()).Replace("{xx}", pageCount.ToString());
		}

		/// <summary>
		/// Pipeline: normalise page rotation, optionally add margin space sized per page, then
		/// stamp each selected page and serialise. Any exception becomes the full ex.ToString() in
		/// haserrors and a null return.
		/// </summary>
		public byte[] ApplyAnnotationPDF(List<string> annotationText, out string haserrors)
		{
			try
			{
				byte[] inputBytes = _imageBytes;
				haserrors = null;
				//Rotation
				inputBytes = PDFHelper.GetRotatedDoc(inputBytes, true);
				if (AddWhiteSpace)
				{
					inputBytes = PDFHelper.AddRemoveWhiteSpace(inputBytes, this.PDFPage, this.PageSideToApplyAnnotation, (doc) =>
					{
						// The margin is measured per page because {x} and {xx} substitution can
						// change the text width from page to page.
						return GetWhiteSpaceSize(GetTextRectangle(doc.PageNumber, doc.PageCount));
					}, PreserveOriginalImageDimensions, false);
				}
				using (ABCpdf11.Doc pdfToAnnotate = new ABCpdf11.Doc())
				{
					pdfToAnnotate.Read(inputBytes);

					for (int pageNo = 1; pageNo <= pdfToAnnotate.PageCount; pageNo++)
					{
						// PDFPage of 0 or less passes every page; otherwise only the matching page
						// is stamped.
						if (this.PDFPage == pageNo || this.PDFPage <= 0)
						{
							if (this.ImprintStampFirstPageOnly && pageNo > 1)
								continue;
							pdfToAnnotate.PageNumber = pageNo;
							// The drawing rectangle and transform are reset for each page so
							// placement from the previous page does not carry over.
							pdfToAnnotate.Rect.String = pdfToAnnotate.MediaBox.String;
							pdfToAnnotate.Transform.Reset();
							// Measured per page for the same page-number reason, and includes the
							// logo height when a logo is set.
							var rect = GetTextRectangle(pdfToAnnotate.PageNumber, pdfToAnnotate.PageCount);
							this.TransformPDFForAnnotation(rect, pdfToAnnotate);
							if (this.AnnotationImage != null)
							{
								ApplyAnnotationImageAndText(pdfToAnnotate, rect);
							}
							else
							{
								this.AddStyledTextAnnotation(pdfToAnnotate, pdfToAnnotate.PageNumber, pdfToAnnotate.PageCount);
							}
						}
					}
					// With no exception the rewritten document is returned even if no page matched
					// PDFPage.
					return PDFHelper.GetPDFBytes(pdfToAnnotate, false, false, true, false);
				}
			}
			catch (Exception ex)
			{
				haserrors = ex.ToString();
			}
			return null;
		}

		/// <summary>
		/// Draws the text and then places the logo at the left edge. Example: a 200x100 pixel logo
		/// is 48x24 units; if the text is 12 units tall and the combined rectangle 24, the text top
		/// drops by 6 so the text is centred against the logo.
		/// </summary>
		private void ApplyAnnotationImageAndText(ABCpdf11.Doc doc, ABCpdf11.XRect rect)
		{
			var originalTop = doc.Rect.Top;
			var imageWidth = AnnotationImage.Width * Annotation.PDFDPI;
			var textRect = GetTextRectangle(doc.PageNumber, doc.PageCount, false);
			if (textRect.Height < rect.Height)
				doc.Rect.Top = doc.Rect.Top - (rect.Height - textRect.Height) / 2;
			// Text that would start inside the logo's width is pushed to 5 units right of the
			// logo.
			if (doc.Rect.Left < imageWidth)
				doc.Rect.Left = imageWidth + 5;
			this.AddStyledTextAnnotation(doc, doc.PageNumber, doc.PageCount);
			// The rectangle is restored to the original top before the logo box is built, so the
			// logo aligns with the strip's top, not the shifted text.
			doc.Rect.Top = originalTop;
			doc.Rect.Bottom = doc.Rect.Top - AnnotationImage.Height * Annotation.PDFDPI;
			doc.Rect.Left = 0;
			doc.Rect.Width = imageWidth;
			doc.Rect.Height = AnnotationImage.Height * Annotation.PDFDPI;
			doc.AddImageBitmap((Bitmap)AnnotationImage, true);
		}
		/// <summary>
		/// transforms to align the annotation
		/// </summary>
		/// <param name="rect"></param>
		/// <param name="doc"></param>
		private void TransformPDFForAnnotation(ABCpdf11.XRect rect, ABCpdf11.Doc doc)
		{
			// Places the drawing origin for the current page. Vertical text rotates the transform
			// about (0, page height) and then translates, while horizontal text only moves
			// doc.Rect. The 2 unit margin keeps text off the page edge on RIGHT and BOTTOM.
			int textMargin = 2;
			double x = XLoc * Annotation.PDFDPI;
			double y = YLoc * Annotation.PDFDPI;
			if (this.AnnotationTextDirection == TextDirection.TOP_TO_BOTTOM)
			{
				doc.Transform.Rotate(270, 0, doc.MediaBox.Height);
				if (PageSideToApplyAnnotation == PageSide.RIGHT)
				{
					doc.Transform.Translate(doc.MediaBox.Width - textMargin, -y);
				}
				else if (PageSideToApplyAnnotation == PageSide.BOTTOM)
				{
					doc.Transform.Translate(rect.Height + x, rect.Width + textMargin - doc.MediaBox.Height);
				}
				else
					doc.Transform.Translate(rect.Height + x, -y);
			}
			else if (this.AnnotationTextDirection == TextDirection.BOTTOM_TO_TOP)
			{
				doc.Transform.Rotate(90, 0, doc.MediaBox.Height);
				if (PageSideToApplyAnnotation == PageSide.RIGHT)
				{
					doc.Transform.Translate(doc.MediaBox.Width - rect.Height - textMargin, y - doc.MediaBox.Height);
				}
				else if (PageSideToApplyAnnotation == PageSide.BOTTOM)
				{
					doc.Transform.Translate(x, textMargin - doc.MediaBox.Height);
				}
				else
					doc.Transform.Translate(x, -y - rect.Width);
			}
			else
			{
				if (PageSideToApplyAnnotation == PageSide.RIGHT)
				{
					// Right side: the text's right edge sits 2 units in from the page edge, and
					// YLoc measures down from the top.
					doc.Rect.Left = doc.MediaBox.Width - textMargin - rect.Width;
					doc.Rect.Top = doc.MediaBox.Height - y;
				}
				else if (PageSideToApplyAnnotation == PageSide.BOTTOM)
				{
					doc.Rect.Left = x;
					// Bottom side: the rectangle's top is set so the text ends 2 units above the
					// bottom edge.
					doc.Rect.Top = textMargin + rect.Height;
				}
				else
				{
					doc.Rect.Left = x;
					doc.Rect.Top = doc.MediaBox.Height - y;
				}
			}
		}
		/// <summary>
		/// Outputs the size of annotation to add
		/// </summary>
		/// <param name="rect"></param>
		/// <returns></returns>
		private double GetWhiteSpaceSize(ABCpdf11.XRect rect)
		{
			// Strip thickness to add to a page: the text extent across the strip plus the margin
			// on bottom or right sides, or plus the scaled offset otherwise. Example: horizontal
			// text at TOP, 30 units tall, YLoc 50 gives 30 + 12 = 42.
			int textMargin = 2;
			double x = XLoc * Annotation.PDFDPI;
			double y = YLoc * Annotation.PDFDPI;
			bool isHorizontal = AnnotationTextDirection == TextDirection.LEFT_TO_RIGHT || AnnotationTextDirection == TextDirection.RIGHT_TO_LEFT;
			var val = rect.Height;
			if (isHorizontal)
			{
				// Horizontal text on a left or right side is as thick as the text is wide.
				if (PageSideToApplyAnnotation == PageSide.LEFT || PageSideToApplyAnnotation == PageSide.RIGHT)
					val = rect.Width;
				if (PageSideToApplyAnnotation == PageSide.BOTTOM)
					val += textMargin;
				else
					val += y;
			}
			else
			{
				// Vertical text on top or bottom takes the text width as thickness, since the
				// rotated line runs across the strip.
				if (PageSideToApplyAnnotation == PageSide.TOP || PageSideToApplyAnnotation == PageSide.BOTTOM)
					val = rect.Width;

				if (PageSideToApplyAnnotation == PageSide.RIGHT)
					val += textMargin;
				else
					val += x;
			}

			return val;
		}
		/// <summary>
		/// gets the text rectangle size
		/// </summary>
		/// <param name="page"></param>
		/// <param name="pageCount"></param>
		/// <param name="withAnnotation"></param>
		/// <returns></returns>
		private ABCpdf11.XRect GetTextRectangle(int page, int pageCount, bool withAnnotation = true)
		{
			// Measures the text by laying it out in a throwaway document. A null result becomes an
			// empty XRect, and withAnnotation=false leaves the logo out so the caller can compare
			// text against logo height.
			ABCpdf11.XRect rect;
			using (ABCpdf11.Doc textDoc = new ABCpdf11.Doc())
			{
				rect = this.AddStyledTextAnnotation(textDoc, page, pageCount);
			}
			if (rect == null)
				rect = new ABCpdf11.XRect();
			if (withAnnotation && this.AnnotationImage != null)
				rect.Height = Math.Max(rect.Height, this.AnnotationImage.Height * Annotation.PDFDPI);
			return rect;
		}
		/// <summary>
		/// gets the annotation text
		/// </summary>
		/// <param name="pageCount"></param>
		private string GetPDFAnnotation(int page, int pageCount)
		{
			// Builds styled text markup: lines joined with <BR>, an extra </BR> before </Font>,
			// and page numbers replaced after joining. Empty or "black" gives black; any other
			// name is lowercased and inserted unchanged.
			if (this.AnnotationTextColor == "" || this.AnnotationTextColor.ToLower() == "black")
				return "<Font color=\"black\">" + ReplaceAnnotationPageNumbers(String.Join("<BR>", AnnotationText.ToArray()) + "</BR></Font>", page, pageCount);
			else
				return "<Font color=\"" + this.AnnotationTextColor.ToLower() + "\">" + ReplaceAnnotationPageNumbers(String.Join("<BR>", AnnotationText.ToArray()) + "</BR></Font>", page, pageCount);
		}
		/// <summary>
		/// Stamps the raster page and returns TIFF bytes, or null with a message in haserrors.
		/// Without a bitmap (PDF mode, or a failed load) it returns "No Image Supplied". The strip
		/// size must be computed before SetWorkingRec, which positions the strip from it.
		/// </summary>
		public byte[] ApplyAnnotation(List<string> annotationText, out string haserrors)
		{
			byte[] imageStream = null;
			try
			{
				if (ImageToReceiveAnnotation == null)
				{
					haserrors = "No Image Supplied";
					return imageStream;
				}
				annotationHeight_DPI = DPIToAdd();
				Rectangle workingRec;
				SetWorkingRec(out workingRec, annotationHeight_DPI);
				if (AddWhiteSpace)
				{
					using (System.Drawing.Image annoImage = ImageFunctions.AddWhiteSpace(ImageToReceiveAnnotation, annotationHeight_DPI, PageSideToApplyAnnotation, PreserveOriginalImageDimensions, out ImageRectangle, out haserrors))
					{
						// The stamp is applied only if the helper produced an image and reported
						// an empty error string; otherwise its error text is returned.
						if (annoImage != null && haserrors.Length == 0)
						{
							haserrors = ApplyAndSaveAnnotation(ref imageStream, workingRec, annoImage);
						}
					}

				}
				else
				{
					// Without white space the strip is drawn straight over the working bitmap at
					// the configured offsets.
					haserrors = ApplyAndSaveAnnotation(ref imageStream, workingRec, ImageToReceiveAnnotation);
				}
			}
			catch (Exception ex)
			{
				haserrors = ex.Message;
			}

			return imageStream;
		}
		/// <summary>
		/// 
		/// </summary>
		/// <param name="answer"></param>
		/// <param name="workingRec"></param>
		/// <param name="image"></param>
		/// <returns></returns>
		string ApplyAndSaveAnnotation(ref byte[] answer, Rectangle workingRec, System.Drawing.Image image)
		{
			// Renders the stamp and encodes it. Format is forced to be kept only when
			// RetainReceivedImageFormat is set and either the result contains colour or the text
			// colour is neither black nor empty.
			string err;
			using (System.Drawing.Image outputimage = ApplyTextAndImage(image, workingRec, out err))
			{
				if (err.Length == 0)
				{
					answer = SaveBitmapAsStreamWithCompression_AsyncSafe(outputimage, (AnnotateStamp.IsColor(outputimage) || (this.AnnotationTextColor.ToLower() != "black" && this.AnnotationTextColor != "")) && this.RetainReceivedImageFormat);
				}
			}
			return err;
		}
		/// <summary>
		/// Saves the image as a compressed tiff
		/// </summary>
		/// <param name="source">the bitmap to save</param>
		/// <returns>a byte[]</returns>
		public byte[] SaveBitmapAsStreamWithCompression_AsyncSafe(System.Drawing.Image source, bool forceretainformat = false)
		{
			// The received format is kept when the original is not 1 bit per pixel and retention
			// is requested, or when the caller forces it.
			return ImageHelper.CompressTiff(source, (this.OriginalImage.PixelFormat != PixelFormat.Format1bppIndexed && this.RetainReceivedImageFormat) || forceretainformat);
		}

		public byte[] SaveBitmapAsStreamwithCCITT4Compression_AsyncSafe(System.Drawing.Image source)
		{
			// Writes the image to a temp file, disposes it, then reloads the file with ImagXpress
			// and saves a CCITT4 TIFF into memory. The caller's image is unusable afterwards,
			// since it is disposed here.
			MemoryStream thisStreamNow = new System.IO.MemoryStream();
			string savetempfile = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName());
			try
			{
				source.Save(savetempfile);
				source.Dispose();
				source = null;
				using (Accusoft.ImagXpressSdk.ImagXpress imagx = new Accusoft.ImagXpressSdk.ImagXpress())
				{
					imagx.Licensing.UnlockRuntime(ImagXpressUnlockCode1, ImagXpressUnlockCode2, ImagXpressUnlockCode3, ImagXpressUnlockCode4);
					imagx.Licensing.LicenseEditionChoice = LicenseEditionType.Collection;
					using (Accusoft.ImagXpressSdk.ImageX tempBitmapImagX = Accusoft.ImagXpressSdk.ImageX.FromFile(imagx, savetempfile))
					{
						Accusoft.ImagXpressSdk.SaveOptions saveOptions = new SaveOptions();
						// choose tiff first because there's a glitch in imagx where changing things
						// modifies the behavior of operations that preceed it in the code.
						saveOptions.Format = Accusoft.ImagXpressSdk.ImageXFormat.Tiff;

						// set to CCITT4 compression
						saveOptions.Tiff.Compression = Accusoft.ImagXpressSdk.Compression.Ccitt4;

						// save the stream back to our pointer..
						tempBitmapImagX.SaveStream(thisStreamNow, saveOptions);
					}
				}
				// now get rid of our file..
				try
				{
					File.Delete(savetempfile);
				}
				catch (Exception)
				{
				}
			}
			catch (Exception)
			{
				// Retry path: if the first attempt threw after the image was disposed, the file
				// written before is reused as is; a second failure propagates to the caller.
				if (source != null)
				{
					source.Save(savetempfile);
					source.Dispose();
					source = null;
				}
				using (Accusoft.ImagXpressSdk.ImagXpress imagx = new Accusoft.ImagXpressSdk.ImagXpress())
				{
					imagx.Licensing.UnlockRuntime(ImagXpressUnlockCode1, ImagXpressUnlockCode2, ImagXpressUnlockCode3, ImagXpressUnlockCode4);
					imagx.Licensing.LicenseEditionChoice = LicenseEditionType.Collection;
					using (Accusoft.ImagXpressSdk.ImageX tempBitmapImagX = Accusoft.ImagXpressSdk.ImageX.FromFile(imagx, savetempfile))
					{
						Accusoft.ImagXpressSdk.SaveOptions saveOptions = new SaveOptions();
						// choose tiff first because there's a glitch in imagx where changing things
						// modifies the behavior of operations that preceed it in the code.
						saveOptions.Format = Accusoft.ImagXpressSdk.ImageXFormat.Tiff;

						// set to CCITT4 compression
						saveOptions.Tiff.Compression = Accusoft.ImagXpressSdk.Compression.Ccitt4;

						// save the stream back to our pointer..
						tempBitmapImagX.SaveStream(thisStreamNow, saveOptions);
					}
				}
				// now get rid of our file..
				try
				{
					File.Delete(savetempfile);
				}
				catch (Exception)
				{
				}
			}
			// The stream is copied out before disposal, so the returned array stays valid.
			byte[] outputbytes = thisStreamNow.ToArray();
			thisStreamNow.Dispose();
			thisStreamNow = null;
			return outputbytes;
		}

		/// <summary>
		/// Saves the image as a CCITT4 compressed tiff
		/// </summary>
		/// <param name="source">the bitmap to save</param>
		/// <returns>a byte[]</returns>
		public static byte[] SaveImageAsByteArray(System.Drawing.Image source, annoImageRequestLocation locale = annoImageRequestLocation.WindowsClient)
		{
			// Returns CCITT4 TIFF bytes, or null when anything throws, because exceptions are
			// swallowed. Locations other than WindowsClient go through the WPF encoder path in
			// SaveImageAsByteArrayEx.
			byte[] outputbytes = null;
			try
			{
				if (locale != annoImageRequestLocation.WindowsClient)
					return SaveImageAsByteArrayEx(source);

				// GDI+ TIFF encoding with quality 100 and compression parameter 4, which GDI+
				// defines as CCITT4.
				System.Drawing.Imaging.ImageCodecInfo tiffImagingInfo = Annotation.GetEncoder(System.Drawing.Imaging.ImageFormat.Tiff);
				using (System.Drawing.Imaging.EncoderParameters ep1 = new System.Drawing.Imaging.EncoderParameters(2))
				{
					System.Drawing.Imaging.Encoder eq = System.Drawing.Imaging.Encoder.Quality;
					System.Drawing.Imaging.Encoder ec = System.Drawing.Imaging.Encoder.Compression;
					using (System.Drawing.Imaging.EncoderParameter eqp = new System.Drawing.Imaging.EncoderParameter(eq, 100L))
					{
						using (System.Drawing.Imaging.EncoderParameter ecp = new System.Drawing.Imaging.EncoderParameter(ec, 4L))
						{
							ep1.Param[0] = eqp;
							ep1.Param[1] = ecp;

							using (MemoryStream s1 = new MemoryStream())
							{
								bool savedWithTiffEncoder = false;
								OperatingSystem os = Environment.OSVersion;
								if (os.Version.Major.ToString() == "5")
								{
									// Only on OS version 5.2 the image is first saved as a plain
									// TIFF and then re-encoded with the WPF TiffBitmapEncoder set
									// to Ccitt4.
									if (os.Version.Minor.ToString() == "2")
									{
										source.Save(s1, System.Drawing.Imaging.ImageFormat.Tiff);
										s1.Position = 0;
										BitmapImage image = new BitmapImage();
										image.BeginInit();
										image.StreamSource = s1;
										image.EndInit();

										TiffBitmapEncoder encoder = new TiffBitmapEncoder();
										encoder.Compression = TiffCompressOption.Ccitt4;
										encoder.Frames.Add(BitmapFrame.Create(image));
										using (MemoryStream s2 = new MemoryStream())
										{
											encoder.Save(s2);
											outputbytes = s2.ToArray();
										}
										savedWithTiffEncoder = true;
									}
								}
								if (!savedWithTiffEncoder)
								{
									// On every other OS the GDI+ codec path is used; the position
									// is reset before and after so ToArray sees a stream written
									// from the start.
									s1.Position = 0;
									source.Save(s1, tiffImagingInfo, ep1);
									s1.Position = 0;
									outputbytes = s1.ToArray();
								}
							}
						}
					}
				}
			}
			catch (Exception)
			{
			}
			return outputbytes;
		}

		/// <summary>
		/// Round-trips through a GDI+ TIFF save and a WPF TiffBitmapEncoder with Ccitt4; unlike
		/// SaveImageAsByteArray it does not catch, so direct callers see exceptions.
		/// </summary>
		public static byte[] SaveImageAsByteArrayEx(System.Drawing.Image source)
		{
			byte[] outputbytes = null;
			using (MemoryStream ms = new MemoryStream())
			{
				using (MemoryStream s1 = new MemoryStream())
				{
					ms.Position = 0;
					source.Save(ms, System.Drawing.Imaging.ImageFormat.Tiff);
					ms.Position = 0;
					BitmapImage image = new BitmapImage();
					image.BeginInit();
					image.StreamSource = ms;
					image.EndInit();

					TiffBitmapEncoder encoder = new TiffBitmapEncoder();
					encoder.Compression = TiffCompressOption.Ccitt4;
					encoder.Frames.Add(BitmapFrame.Create(image));
					encoder.Save(s1);
					outputbytes = s1.ToArray();
				}
			}
			return outputbytes;
		}


		#endregion

		#region Private Functions

		/// <summary>
		/// Reverses a PDF stamp: the margin is taken back out through AddRemoveWhiteSpace with its
		/// last flag true, then the text area on each selected page is redacted to white. The page
		/// filter here uses PDFPage alone.
		/// </summary>
		private byte[] RemoveAnnotationPDF(out string haserrors)
		{
			try
			{
				byte[] inputBytes = _imageBytes;
				haserrors = string.Empty;
				if (AddWhiteSpace)
				{
					inputBytes = PDFHelper.AddRemoveWhiteSpace(inputBytes, this.PDFPage, this.PageSideToApplyAnnotation, (doc) =>
					{
						return GetWhiteSpaceSize(GetTextRectangle(doc.PageNumber, doc.PageCount));
					}, PreserveOriginalImageDimensions, true);
				}
				using (ABCpdf11.Doc pdfToAnnotate = new ABCpdf11.Doc())
				{
					pdfToAnnotate.Read(inputBytes);

					for (int pageNo = 1; pageNo <= pdfToAnnotate.PageCount; pageNo++)
					{
						if (this.PDFPage == pageNo || this.PDFPage <= 0)
						{
							pdfToAnnotate.PageNumber = pageNo;
							pdfToAnnotate.Rect.String = pdfToAnnotate.MediaBox.String;
							pdfToAnnotate.Transform.Reset();
							var rect = GetTextRectangle(pdfToAnnotate.PageNumber, pdfToAnnotate.PageCount);
							TransformPDFForAnnotation(rect, pdfToAnnotate);
							// On right or bottom sides the redaction box runs to the page edge, so
							// the margin between text and edge is whited out too.
							if (PageSideToApplyAnnotation == PageSide.RIGHT)
							{
								pdfToAnnotate.Rect.Right = pdfToAnnotate.MediaBox.Width;
							}
							else
								pdfToAnnotate.Rect.Right = pdfToAnnotate.Rect.Left + rect.Width;
							if (PageSideToApplyAnnotation == PageSide.BOTTOM)
							{
								pdfToAnnotate.Rect.Bottom = 0;
							}
							else
								pdfToAnnotate.Rect.Bottom = pdfToAnnotate.Rect.Top - rect.Height;

							// WhiteOut redaction covers the current doc.Rect on page pageNo.
							PDFHelper.RedactDoc(new CefAnnotation() { Page = pageNo, WhiteOut = true }, pdfToAnnotate);
						}
					}
					return PDFHelper.GetPDFBytes(pdfToAnnotate, false, false, true, false);
				}
			}
			catch (Exception ex)
			{
				haserrors = ex.ToString();
			}
			return null;
		}

		/// <summary>
		/// Two strategies: with white space the strip is cut away by copying only the page area
		/// into a new bitmap, and without it the strip is painted white through the stamping path.
		/// There is no catch, so exceptions reach the caller while temp is still disposed in
		/// finally.
		/// </summary>
		private byte[] RemoveAnnotation(out string haserrors)
		{
			byte[] imageStream = null;
			haserrors = string.Empty;
			Bitmap temp = null;
			try
			{
				Rectangle imgRec = new Rectangle(0, 0, 0, 0);
				Rectangle workingRec = new Rectangle(0, 0, 0, 0);

				if (AddWhiteSpace)
				{
					int whitespace;
					whitespace = DPIToAdd();

					SetWorkingRecRemove(out workingRec, whitespace);
					// Source rectangle of the page content left once the strip is excluded.
					imgRec = GetOriginalImageRecRemove(workingRec);

					// Preserving dimensions stretches the remaining content back to the original
					// size; otherwise the output is just the cropped area.
					if (PreserveOriginalImageDimensions)
					{
						temp = new Bitmap(OriginalImage.Width, OriginalImage.Height);
						temp.SetResolution(300, 300);
					}
					else
					{
						temp = new Bitmap(imgRec.Width, imgRec.Height);
						temp.SetResolution(300, 300);
					}

					using (Graphics gfx = Graphics.FromImage(temp))
					{
						gfx.FillRectangle(Brushes.White, 0, 0, temp.Width, temp.Height);
						// Nearest-neighbour copies pixels without blending, so no grey edges are
						// introduced while resizing.
						gfx.InterpolationMode = InterpolationMode.NearestNeighbor;

						gfx.DrawImage(ImageToReceiveAnnotation, new Rectangle(0, 0, temp.Width, temp.Height),
									  imgRec, GraphicsUnit.Pixel);
					}
				}
				else
				{
					Rectangle annoOnly = new Rectangle(new Point(0, 0), new Size(0, 0));
					annotationHeight_DPI = DPIToAdd();
					SetWorkingRec(out annoOnly, annotationHeight_DPI);
					// REMOVE makes the background brush white and the text brush transparent. Mode
					// stays REMOVE for this instance afterwards.
					Mode = AnnotationMode.REMOVE;
					// With no margin, the page is redrawn through the normal stamping path, with
					// the strip painted white over the text.
					temp = ApplyTextAndImage(ImageToReceiveAnnotation, annoOnly, out haserrors) as Bitmap;
				}

				// Both branches finish through the same TIFF compression, which uses
				// OriginalImage's pixel format to choose the output format.
				imageStream = this.SaveBitmapAsStreamWithCompression_AsyncSafe(temp);
			}
			finally
			{
				if (temp != null)
				{
					temp.Dispose();
					temp = null;
				}
			}

			return imageStream;
		}

		/// <summary>
		/// Destination rectangle in the output canvas where the page itself is drawn. Example at
		/// TOP: a 2550x3300 page with a 120 pixel strip and preserved dimensions gives
		/// (0,120,2550,3180); without preservation it gives (0,120,2550,3300), a full-height page
		/// shifted below the strip.
		/// </summary>
		private Rectangle GetOriginalImageRec(Rectangle workRec)
		{
			Rectangle rec = new Rectangle(0, 0, 0, 0);

			switch (PageSideToApplyAnnotation)
			{
				case PageSide.TOP:
				case PageSide.NONE:
					rec.X = 0;
					rec.Y = (AddWhiteSpace) ? workRec.Height : 0;
					rec.Width = workRec.Width;
					if (PreserveOriginalImageDimensions)
						rec.Height = (AddWhiteSpace) ? ImageToReceiveAnnotation.Height - workRec.Height : ImageToReceiveAnnotation.Height;
					else
						rec.Height = ImageToReceiveAnnotation.Height;
					break;
				case PageSide.BOTTOM:
					rec.X = 0;
					rec.Y = 0;
					rec.Width = workRec.Width;
					if (PreserveOriginalImageDimensions)
						rec.Height = (AddWhiteSpace) ? ImageToReceiveAnnotation.Height - workRec.Height : ImageToReceiveAnnotation.Height;
					else
						rec.Height = ImageToReceiveAnnotation.Height;
					break;
				// On side placements the content width shrinks by the strip when preserving, and
				// the height is the strip height, which SetWorkingRec sets to the full page
				// height.
				case PageSide.LEFT:
					rec.X = (AddWhiteSpace) ? workRec.Width : 0;
					rec.Y = 0;
					if (PreserveOriginalImageDimensions)
						rec.Width = (AddWhiteSpace) ? ImageToReceiveAnnotation.Width - workRec.Width : ImageToReceiveAnnotation.Width;
					else
						rec.Width = ImageToReceiveAnnotation.Width;
					rec.Height = workRec.Height;
					break;
				case PageSide.RIGHT:
					rec.X = 0;
					rec.Y = 0;
					if (PreserveOriginalImageDimensions)
						rec.Width = (AddWhiteSpace) ? ImageToReceiveAnnotation.Width - workRec.Width : ImageToReceiveAnnotation.Width;
					else
						rec.Width = ImageToReceiveAnnotation.Width;
					rec.Height = workRec.Height;
					break;
				// Any other PageSide value is treated like TOP with white space always counted,
				// but without the preserve-dimensions choice.
				default:
					rec.X = 0;
					rec.Y = workRec.Height;
					rec.Width = workRec.Width;
					rec.Height = (AddWhiteSpace) ? ImageToReceiveAnnotation.Height - workRec.Height : ImageToReceiveAnnotation.Height;
					break;
			}

			return rec;
		}

		/// <summary>
		/// Source rectangle of the page content to keep when removing. RemoveAnnotation calls it
		/// only with AddWhiteSpace true, so both branches subtract the strip: at TOP a 2550x3300
		/// page with a 120 strip yields (0,120,2550,3180).
		/// </summary>
		private Rectangle GetOriginalImageRecRemove(Rectangle workRec)
		{
			Rectangle rec = new Rectangle(0, 0, 0, 0);

			switch (PageSideToApplyAnnotation)
			{
				case PageSide.TOP:
				case PageSide.NONE:
					rec.X = 0;
					rec.Y = workRec.Height;
					rec.Width = workRec.Width;
					if (!PreserveOriginalImageDimensions)
						rec.Height = (AddWhiteSpace) ? ImageToReceiveAnnotation.Height - workRec.Height : ImageToReceiveAnnotation.Height;
					else
						rec.Height = ImageToReceiveAnnotation.Height - workRec.Height;
					break;
				case PageSide.BOTTOM:
					rec.X = 0;
					rec.Y = 0;
					rec.Width = workRec.Width;
					if (!PreserveOriginalImageDimensions)
						rec.Height = (AddWhiteSpace) ? ImageToReceiveAnnotation.Height - workRec.Height : ImageToReceiveAnnotation.Height;
					else
						rec.Height = ImageToReceiveAnnotation.Height - workRec.Height;
					break;
				case PageSide.LEFT:
					rec.X = workRec.Width;
					rec.Y = 0;
					if (!PreserveOriginalImageDimensions)
						rec.Width = (AddWhiteSpace) ? ImageToReceiveAnnotation.Width - workRec.Width : ImageToReceiveAnnotation.Width;
					else
						rec.Width = ImageToReceiveAnnotation.Width - workRec.Width;
					rec.Height = workRec.Height;
					break;
				case PageSide.RIGHT:
					rec.X = 0;
					rec.Y = 0;
					if (!PreserveOriginalImageDimensions)
						rec.Width = (AddWhiteSpace) ? ImageToReceiveAnnotation.Width - workRec.Width : ImageToReceiveAnnotation.Width;
					else
						rec.Width = ImageToReceiveAnnotation.Width - workRec.Width;
					rec.Height = workRec.Height;
					break;
				default:
					rec.X = 0;
					rec.Y = workRec.Height;
					rec.Width = workRec.Width;
					rec.Height = (AddWhiteSpace) ? ImageToReceiveAnnotation.Height - workRec.Height : ImageToReceiveAnnotation.Height;
					break;
			}

			return rec;
		}

		/// <summary>
		/// With white space the strip is filled white; when stamping over the page it is
		/// transparent so the page shows through around the text; in REMOVE mode it is always
		/// white.
		/// </summary>
		private Brush GetBackgroundBrush()
		{
			Brush userBrush = Brushes.White;
			if (Mode == AnnotationMode.APPLY)
			{
				if (AddWhiteSpace)
				{
					userBrush = Brushes.White;
				}
				else
				{
					userBrush = Brushes.Transparent;
				}
			}
			else
			{
				userBrush = Brushes.White;
			}
			return userBrush;
		}

		/// <summary>
		/// Transparent text in REMOVE mode leaves only the white background fill visible in the
		/// strip.
		/// </summary>
		private Brush GetForegroundBrush()
		{
			Brush userBrush = Brushes.White;
			if (Mode == AnnotationMode.APPLY)
			{
				userBrush = GetBrush(AnnotationTextColor);
			}
			else
			{
				userBrush = Brushes.Transparent;
			}
			return userBrush;
		}

		/// <summary>
		/// Helper function to get a specific codec by image format.
		/// </summary>
		/// <param name="format"></param>
		/// <returns></returns>
		public static ImageCodecInfo GetEncoder(System.Drawing.Imaging.ImageFormat format)
		{
			// Returns the first registered codec whose FormatID matches the format's Guid, or null
			// when none does.
			foreach (ImageCodecInfo codec in ImageCodecInfo.GetImageDecoders())
			{
				if (codec.FormatID == format.Guid)
				{
					return codec;
				}
			}
			return null;
		}

		/// <summary>
		/// Rectangle on the output canvas that the strip occupies. Example at BOTTOM on a 3300 tall
		/// page with a 120 strip: preserving gives Y = 3180, inside the page, and not preserving
		/// gives Y = 3300, just past the old edge. Without white space a top or bottom strip starts
		/// at X 0 and Y = YLoc.
		/// </summary>
		private void SetWorkingRec(out Rectangle workingRec, int whiteSpace)
		{
			workingRec = new Rectangle();

			if (PageSideToApplyAnnotation == PageSide.TOP || PageSideToApplyAnnotation == PageSide.BOTTOM)
			{
				workingRec.Width = ImageToReceiveAnnotation.Width;
				workingRec.Height = whiteSpace;
				workingRec.X = 0;
				if (AddWhiteSpace)
				{
					if (PreserveOriginalImageDimensions)
						workingRec.Y = (PageSideToApplyAnnotation == PageSide.TOP) ? 0 : ImageToReceiveAnnotation.Height - whiteSpace;
					else
						workingRec.Y = (PageSideToApplyAnnotation == PageSide.TOP) ? 0 : ImageToReceiveAnnotation.Height;
				}
				else
					workingRec.Y = YLoc;
			}
			else if (PageSideToApplyAnnotation == PageSide.LEFT || PageSideToApplyAnnotation == PageSide.RIGHT)
			{
				// Side strips span the full page height with width equal to the strip thickness;
				// this branch ignores AddWhiteSpace and always anchors at the left or right edge.
				workingRec.Width = whiteSpace;
				workingRec.Height = ImageToReceiveAnnotation.Height;
				if (PreserveOriginalImageDimensions)
					workingRec.X = (PageSideToApplyAnnotation == PageSide.LEFT) ? 0 : ImageToReceiveAnnotation.Width - whiteSpace;
				else
					workingRec.X = (PageSideToApplyAnnotation == PageSide.LEFT) ? 0 : ImageToReceiveAnnotation.Width;
				workingRec.Y = 0;
			}
			else
			{
				// Any other side places the strip at (XLoc, YLoc) running to the right edge.
				workingRec.Width = ImageToReceiveAnnotation.Width - XLoc;
				workingRec.Height = whiteSpace;
				workingRec.X = XLoc;
				workingRec.Y = YLoc;
			}
		}

		/// <summary>
		/// Same layout as SetWorkingRec, except that with white space a bottom or right strip
		/// always sits inside the page, and side strips without white space start at XLoc.
		/// </summary>
		private void SetWorkingRecRemove(out Rectangle workingRec, int whiteSpace)
		{
			workingRec = new Rectangle();

			if (PageSideToApplyAnnotation == PageSide.TOP || PageSideToApplyAnnotation == PageSide.BOTTOM)
			{
				workingRec.Width = ImageToReceiveAnnotation.Width;
				workingRec.Height = whiteSpace;
				workingRec.X = 0;
				if (AddWhiteSpace)
				{
					workingRec.Y = (PageSideToApplyAnnotation == PageSide.TOP) ? 0 : ImageToReceiveAnnotation.Height - whiteSpace;
				}
				else
					workingRec.Y = YLoc;
			}
			else if (PageSideToApplyAnnotation == PageSide.LEFT || PageSideToApplyAnnotation == PageSide.RIGHT)
			{
				workingRec.Width = whiteSpace;
				workingRec.Height = ImageToReceiveAnnotation.Height;
				if (AddWhiteSpace)
					workingRec.X = (PageSideToApplyAnnotation == PageSide.LEFT) ? 0 : ImageToReceiveAnnotation.Width - whiteSpace;
				else
					workingRec.X = XLoc;
				workingRec.Y = 0;
			}
			else
			{
				workingRec.Width = ImageToReceiveAnnotation.Width - XLoc;
				workingRec.Height = whiteSpace;
				workingRec.X = XLoc;
				workingRec.Y = YLoc;
			}
		}

		/// <summary>
		/// Builds the stamped page: a white canvas the size of img, the working page drawn into its
		/// content rectangle, and then a separate strip bitmap composed horizontally, rotated and
		/// drawn into workingRec. img supplies only the canvas size; the page pixels come from
		/// ImageToReceiveAnnotation. The returned bitmap belongs to the caller.
		/// </summary>
		private System.Drawing.Image ApplyTextAndImage(System.Drawing.Image img, Rectangle workingRec, out string haserrors)
		{
			Bitmap text = null;
			haserrors = string.Empty;
			Bitmap working = null;

			try
			{
				text = new Bitmap(img.Width, img.Height);
				text.SetResolution(300, 300);

				Rectangle img_Rec = GetOriginalImageRec(workingRec);

				InterpolationMode im = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
				// Colour content switches both the page copy and the text drawing to
				// nearest-neighbour interpolation.
				if (AnnotateStamp.IsColor(AnnotationImage) || (this.AnnotationTextColor.ToLower() != "black" && this.AnnotationTextColor.ToLower() != ""))
					im = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor;

				using (Graphics gfx = Graphics.FromImage(text))
				{
					Rectangle origRec = new Rectangle(new Point(0, 0), new Size(text.Width, text.Height));
					gfx.InterpolationMode = im;
					gfx.FillRectangle(Brushes.White, origRec);
					gfx.DrawImage(ImageToReceiveAnnotation, img_Rec);
				}

				if (PageSideToApplyAnnotation == PageSide.BOTTOM || PageSideToApplyAnnotation == PageSide.TOP || PageSideToApplyAnnotation == PageSide.NONE)
				{
					working = new Bitmap(workingRec.Size.Width, workingRec.Size.Height);
					working.SetResolution(300, 300);
				}
				else
				{
					// Side strips are built with width and height swapped, so the text is laid out
					// along the long axis and turned by RotateFlip later: a left strip 120 wide on
					// a 3300 tall page is composed as 3300x120.
					working = new Bitmap(workingRec.Size.Height, workingRec.Size.Width);
					working.SetResolution(300, 300);
				}

				using (Graphics g = Graphics.FromImage(working))
				{
					g.InterpolationMode = im;

					g.FillRectangle(GetBackgroundBrush(),
										  new Rectangle(new Point(0, 0), new Size(working.Width, working.Height)));

				}

				List<SizeF> annoTextSize = new List<SizeF>();
				// Convert.ToInt32 rounds half to even, so 12 x 1.5 gives 18 and 11 x 1.5 = 16.5
				// gives 16.
				int fontSize = System.Convert.ToInt32(AnnotationFontSize * fontAdjustment);
				Font f = new Font(AnnotationFontName, fontSize, FontStyle.Bold, GraphicsUnit.Point);
				using (Graphics g = Graphics.FromImage(working))
				{
					foreach (string annoText in AnnotationText)
					{
						annoTextSize.Add(g.MeasureString(annoText, f));
					}
				}

				// Get Largest Width
				int largestWidth = 0;
				// The stored width already includes +1, so widths 300.4 and 250 give 301, and 250
				// is not larger.
				foreach (SizeF size in annoTextSize)
				{
					if (size.Width > largestWidth)
						largestWidth = System.Convert.ToInt32(size.Width) + 1;
				}

				// Total Height
				int workingHeight = GetAnnotationHeight(workingRec);

				// To determine individual blocks height
				int avgHeight = 0;
				int extra = 0;
				if (AnnotationText.Count > 0)
				{
					// The strip thickness is split into one block per line, with the remainder
					// given one pixel at a time to the first lines: 125 over 3 lines gives 42, 42
					// and 41. With no lines nothing is drawn and the blocks stay empty.
					avgHeight = workingHeight / AnnotationText.Count;
					extra = workingHeight % AnnotationText.Count;
				}

				List<Size> blockSizes = new List<Size>();

				int h = 0;
				for (int i = 0; i < AnnotationText.Count; i++)
				{
					if (extra > 0)
					{
						h = avgHeight + 1;
						extra--;
					}
					else
						h = avgHeight;

					blockSizes.Add(new Size(largestWidth, h));
				}

				// 8 pixels of extra width, with lines starting 2 pixels in and vertically centred
				// in their blocks.
				int padding = 8;
				Size textBlock = new Size(largestWidth + padding, workingHeight);

				// A strip thickness of 0, as GetAnnotationHeight returns for a non-positive
				// working height, makes this Bitmap constructor throw ArgumentException.
				using (Bitmap textLines = new Bitmap(textBlock.Width, textBlock.Height))
				{
					textLines.SetResolution(300, 300);

					using (StringFormat drawFormat = new StringFormat())
					{
						drawFormat.LineAlignment = StringAlignment.Center;
						drawFormat.Alignment = StringAlignment.Near;
						using (Graphics g = Graphics.FromImage(textLines))
						{
							Rectangle origRec = new Rectangle(new Point(0, 0), textBlock);
							g.FillRectangle(GetBackgroundBrush(), origRec);

							int lx = 2;
							int ly = 0;

							for (int i = 0; i < AnnotationText.Count; i++)
							{
								g.InterpolationMode = im;
								g.DrawString(AnnotationText[i], f, GetForegroundBrush(), new Rectangle(new Point(lx, ly), blockSizes[i]), drawFormat);
								ly = ly + blockSizes[i].Height;
							}

						}
					}
					f.Dispose();

					decimal ratio = 0;
					int imageHeight = 0;
					int imageWidth = 0;

					if (AnnotationImage != null)
					{
						// The logo is scaled to the strip thickness with its aspect kept: a
						// 200x100 logo in a 120 strip gives ratio 1.2 and 240x120.
						ratio = (decimal)GetAnnotationHeight(workingRec) / (decimal)AnnotationImage.Height;
						imageHeight = GetAnnotationHeight(workingRec);
						imageWidth = System.Convert.ToInt32(AnnotationImage.Width * ratio);
					}

					Size annotationImageSize = new Size(imageWidth, imageHeight);

					// Text and logo offsets are computed from the same sizes, so they sit side by
					// side in the order set by AnnotationImagePosition.
					int offset = GetTextOffset(working.Size, textLines.Size, annotationImageSize);

					using (Graphics g = Graphics.FromImage(working))
					{
						Point p = new Point(offset, 0);
						Rectangle rec = new Rectangle(p, textBlock);
						g.InterpolationMode = im;
						g.DrawImage(textLines, rec);
					}

					// Removal paints the strip white, so the logo is not drawn back onto it.
					if (AnnotationImage != null && Mode == AnnotationMode.APPLY)
					{
						int offsetIm = GetImageOffset(working.Size, textLines.Size, annotationImageSize);

						using (Graphics g = Graphics.FromImage(working))
						{
							Point p = new Point(offsetIm, 0);
							Rectangle rec = new Rectangle(p, annotationImageSize);
							g.InterpolationMode = im;
							g.DrawImage(AnnotationImage, rec);
						}
					}
				}

				// Rotation happens after composition, so layout code only deals with horizontal
				// text; after a 90 or 270 turn the strip's size matches workingRec again.
				int rotate = GetRotation();
				if (rotate != 0)
				{
					working.RotateFlip(GetRotateFlipEnum(rotate));
				}

				using (Graphics g = Graphics.FromImage(text))
				{
					g.InterpolationMode = im;
					// DrawImage scales the strip to workingRec, which also clips or stretches it
					// if the sizes differ.
					g.DrawImage(working, workingRec);
				}
			}
			finally
			{
				if (working != null)
					working.Dispose();
			}

			return text;
		}

		/// <summary>
		/// Right-to-left on top or bottom turns the strip upside down (180); on left or right sides
		/// bottom-to-top gives 270 and every other direction 90. GDI+ turns images clockwise.
		/// </summary>
		private int GetRotation()
		{
			int rotation = 0;

			switch (PageSideToApplyAnnotation)
			{
				case PageSide.TOP:
					if (AnnotationTextDirection == TextDirection.RIGHT_TO_LEFT)
						rotation = 180;
					else
						rotation = 0;
					break;
				case PageSide.BOTTOM:
					if (AnnotationTextDirection == TextDirection.RIGHT_TO_LEFT)
						rotation = 180;
					else
						rotation = 0;
					break;
				case PageSide.LEFT:
					if (AnnotationTextDirection == TextDirection.BOTTOM_TO_TOP)
						rotation = 270;
					else
						rotation = 90;
					break;
				case PageSide.RIGHT:
					if (AnnotationTextDirection == TextDirection.BOTTOM_TO_TOP)
						rotation = 270;
					else
						rotation = 90;
					break;
				default:
					rotation = 0;
					break;
			}

			return rotation;
		}

		/// <summary>
		/// Any angle other than 90, 180 or 270 maps to no rotation.
		/// </summary>
		private System.Drawing.RotateFlipType GetRotateFlipEnum(int rotation)
		{
			System.Drawing.RotateFlipType flipType = System.Drawing.RotateFlipType.RotateNoneFlipNone;

			switch (rotation)
			{
				case 90:
					flipType = System.Drawing.RotateFlipType.Rotate90FlipNone;
					break;
				case 180:
					flipType = System.Drawing.RotateFlipType.Rotate180FlipNone;
					break;
				case 270:
					flipType = System.Drawing.RotateFlipType.Rotate270FlipNone;
					break;
				default:
					flipType = System.Drawing.RotateFlipType.RotateNoneFlipNone;
					break;
			}

			return flipType;
		}

		/// <summary>
		/// Start of the text along the strip: XLoc for top and bottom, YLoc for sides. If text,
		/// logo and offset together exceed the strip length, the offset drops to 0. Example: strip
		/// 2550, text 1800, logo 240, XLoc 600 gives 2640, so x becomes 0 and BEFORETEXT puts the
		/// text at 240.
		/// </summary>
		private int GetTextOffset(Size imageSize, Size TextSize, Size annotationImageSize)
		{
			int offset = 0;
			int imageWidth = imageSize.Width;
			int x = 0;

			switch (PageSideToApplyAnnotation)
			{
				case PageSide.TOP:
				case PageSide.BOTTOM:
					x = XLoc;
					break;
				case PageSide.LEFT:
				case PageSide.RIGHT:
					x = YLoc;
					break;
				default:
					x = XLoc;
					break;
			}

			int totalSpace = TextSize.Width + annotationImageSize.Width + x;

			if (totalSpace > imageWidth)
			{
				totalSpace = totalSpace - x;
				x = 0;
			}

			if (AnnotationImagePosition == ImageLocation.BEFORETEXT)
			{
				offset = annotationImageSize.Width + x;
			}
			else
			{
				offset = x;
			}

			return offset;
		}

		/// <summary>
		/// Mirror of GetTextOffset: BEFORETEXT draws the logo at the offset, and otherwise right
		/// after the text block, whose width includes the 8 pixel padding.
		/// </summary>
		private int GetImageOffset(Size imagesize, Size TextSize, Size annotationImageSize)
		{
			int offset = 0;
			int imageWidth = imagesize.Width;
			int x = 0;
			switch (PageSideToApplyAnnotation)
			{
				case PageSide.TOP:
				case PageSide.BOTTOM:
					x = XLoc;
					break;
				case PageSide.LEFT:
				case PageSide.RIGHT:
					x = YLoc;
					break;
				default:
					x = XLoc;
					break;
			}

			int totalSpace = TextSize.Width + annotationImageSize.Width + x;

			if (totalSpace > imageWidth)
			{
				totalSpace = totalSpace - x;
				x = 0;
			}

			if (AnnotationImagePosition == ImageLocation.BEFORETEXT)
			{
				offset = x;
			}
			else
			{
				offset = x + TextSize.Width;
			}

			return offset;
		}

		/// <summary>
		/// Strip thickness in the horizontal layout: height for top and bottom, width for sides; 0
		/// whenever workingRec.Height is zero or negative.
		/// </summary>
		private int GetAnnotationHeight(Rectangle workingRec)
		{
			int height = 0;
			if (workingRec.Height > 0)
			{
				switch (PageSideToApplyAnnotation)
				{
					case PageSide.TOP:
					case PageSide.BOTTOM:
						height = workingRec.Height;
						break;
					case PageSide.LEFT:
					case PageSide.RIGHT:
						height = workingRec.Width;
						break;
					default:
						height = workingRec.Height;
						break;
				}
			}
			return height;
		}

		/// <summary>
		/// Case-insensitive colour lookup; unknown names give black, and a null name throws from
		/// ToLower.
		/// </summary>
		public static System.Drawing.Color GetColor(string color)
		{
			System.Drawing.Color c = System.Drawing.Color.Black;
			switch (color.ToLower())
			{
				case "red":
					c = System.Drawing.Color.Red;
					break;
				case "orange":
					c = System.Drawing.Color.Orange;
					break;
				case "yellow":
					c = System.Drawing.Color.Yellow;
					break;
				case "green":
					c = System.Drawing.Color.Green;
					break;
				case "blue":
					c = System.Drawing.Color.Blue;
					break;
				case "indigo":
					c = System.Drawing.Color.Indigo;
					break;
				case "violet":
					c = System.Drawing.Color.Violet;
					break;
				case "aqua":
					c = System.Drawing.Color.Aqua;
					break;
				case "gray":
					c = System.Drawing.Color.Gray;
					break;
				case "silver":
					c = System.Drawing.Color.Silver;
					break;
				case "black":
					c = System.Drawing.Color.Black;
					break;
				case "olive":
					c = System.Drawing.Color.Olive;
					break;
				case "teal":
					c = System.Drawing.Color.Teal;
					break;
				case "lime":
					c = System.Drawing.Color.Lime;
					break;
				case "purple":
					c = System.Drawing.Color.Purple;
					break;
				case "fuchsia":
					c = System.Drawing.Color.Fuchsia;
					break;
				case "maroon":
					c = System.Drawing.Color.Maroon;
					break;
			}
			return c;
		}

		/// <summary>
		/// Returns the shared static Brushes instances, so callers must not dispose them; unknown
		/// names give black.
		/// </summary>
		public static System.Drawing.Brush GetBrush(string brushColor)
		{
			System.Drawing.Brush color = System.Drawing.Brushes.Black;
			switch (brushColor.ToLower())
			{
				case "red":
					color = System.Drawing.Brushes.Red;
					break;
				case "orange":
					color = System.Drawing.Brushes.Orange;
					break;
				case "yellow":
					color = System.Drawing.Brushes.Yellow;
					break;
				case "green":
					color = System.Drawing.Brushes.Green;
					break;
				case "blue":
					color = System.Drawing.Brushes.Blue;
					break;
				case "indigo":
					color = System.Drawing.Brushes.Indigo;
					break;
				case "violet":
					color = System.Drawing.Brushes.Violet;
					break;
				case "aqua":
					color = System.Drawing.Brushes.Aqua;
					break;
				case "gray":
					color = System.Drawing.Brushes.Gray;
					break;
				case "silver":
					color = System.Drawing.Brushes.Silver;
					break;
				case "black":
					color = System.Drawing.Brushes.Black;
					break;
				case "olive":
					color = System.Drawing.Brushes.Olive;
					break;
				case "teal":
					color = System.Drawing.Brushes.Teal;
					break;
				case "lime":
					color = System.Drawing.Brushes.Lime;
					break;
				case "purple":
					color = System.Drawing.Brushes.Purple;
					break;
				case "fuchsia":
					color = System.Drawing.Brushes.Fuchsia;
					break;
				case "maroon":
					color = System.Drawing.Brushes.Maroon;
					break;
			}
			return color;
		}

		/// <summary>
		/// Strip thickness in pixels: the larger of the logo height and (line height + 4) times the
		/// line count, plus 1. Example: a 75 pixel line and 3 lines give 237, and with a 100 pixel
		/// logo the result is 238. AnnotationText must be set before this runs, since a null list
		/// throws.
		/// </summary>
		private int DPIToAdd()
		{
			decimal imageHeight = 0;
			decimal textBlockHeight = 0;
			if (AnnotationImage != null)
			{
				imageHeight = AnnotationImage.Height;
			}

			int fontSize = System.Convert.ToInt32(AnnotationFontSize * fontAdjustment);
			int lineHeight = 0;
			using (Graphics g = Graphics.FromImage(ImageToReceiveAnnotation))
			{
				// Line height comes from measuring "dd" at the scaled font on the 300 DPI page, so
				// it matches the size used when drawing.
				using (Font newFont = new Font(AnnotationFontName, fontSize, FontStyle.Bold, GraphicsUnit.Point))
					lineHeight = (int)g.MeasureString("dd", newFont).Height;
			}

			textBlockHeight = (lineHeight + 4) * AnnotationText.Count;
			return System.Convert.ToInt32((Math.Max(imageHeight, textBlockHeight))) + 1;
		}

		#endregion

		#region IDisposable Members

		/// <summary>
		/// Images are disposed before their temp files are deleted, because GDI+ keeps files loaded
		/// with FromFile open. Delete failures are ignored; a second call finds null fields and
		/// only retries the deletes.
		/// </summary>
		public void Dispose()
		{
			if (ImageToReceiveAnnotation != null)
			{
				ImageToReceiveAnnotation.Dispose();
				ImageToReceiveAnnotation = null;
			}
			if (AnnotationImage != null)
			{
				AnnotationImage.Dispose();
				AnnotationImage = null;
			}
			if (AnnotationText != null)
			{
				AnnotationText.Clear();
				AnnotationText = null;
			}
			if (OriginalImage != null)
			{
				OriginalImage.Dispose();
				OriginalImage = null;
			}
			try
			{
				System.IO.File.Delete(this.imageTempFileName);
			}
			catch { }
			try
			{
				if (System.IO.File.Exists(this.annoImageTempFileName))
					System.IO.File.Delete(this.annoImageTempFileName);
			}
			catch { }
		}

		#endregion
	}
}
