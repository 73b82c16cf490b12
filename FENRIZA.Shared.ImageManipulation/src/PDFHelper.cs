using System;
using System.Drawing;
using ABCpdf11 = WebSupergoo.ABCpdf11;

namespace FENRIZA.Shared.ImageManipulation
{
	public static class PDFHelper
	{
		/// <summary>
		/// With upright set, every page that carries a /Rotate is redrawn as the reader shows it,
		/// so that "top" is the top that the reader sees; otherwise the bytes come back as they are.
		/// </summary>
		public static byte[] GetRotatedDoc(byte[] pdf, bool upright)
		{
			if (!upright)
				return pdf;
			using (var source = new ABCpdf11.Doc())
			using (var result = new ABCpdf11.Doc())
			{
				source.Read(pdf);
				for (int page = 1; page <= source.PageCount; page++)
				{
					source.PageNumber = page;
					int rotate = ((source.GetInfoInt(source.Page, "/Rotate") % 360) + 360) % 360;
					var box = source.MediaBox;
					bool turned = rotate == 90 || rotate == 270;
					result.AddPage();
					result.MediaBox.String = "0 0 " + (turned ? box.Height : box.Width) + " " + (turned ? box.Width : box.Height);
					result.Rect.String = "0 0 " + box.Width + " " + box.Height;
					result.Transform.Reset();
					// The reader turns the page clockwise by /Rotate; the content is turned the same way.
					result.Transform.Rotate(-rotate, 0, 0);
					if (rotate == 90)
						result.Transform.Translate(0, box.Width);
					else if (rotate == 180)
						result.Transform.Translate(box.Width, box.Height);
					else if (rotate == 270)
						result.Transform.Translate(box.Height, 0);
					result.AddImageDoc(source, page, null);
				}
				return result.GetData();
			}
		}

		/// <summary>
		/// Adds, or with remove set takes off, a margin as deep as the callback measures on the
		/// given side of each page, or of the one page when page is positive. The page grows (or
		/// shrinks) by the margin, or keeps its size with its content scaled when preserving
		/// dimensions.
		/// </summary>
		public static byte[] AddRemoveWhiteSpace(byte[] pdf, int page, PageSide side, Func<ABCpdf11.Doc, double> margin, bool preserveDimensions, bool remove)
		{
			using (var source = new ABCpdf11.Doc())
			using (var result = new ABCpdf11.Doc())
			{
				source.Read(pdf);
				for (int pageNo = 1; pageNo <= source.PageCount; pageNo++)
				{
					source.PageNumber = pageNo;
					var box = source.MediaBox;
					double depth = (page <= 0 || page == pageNo) ? margin(source) : 0;
					var newBox = Copy(box);
					var target = Copy(box);
					var from = Copy(box);
					if (preserveDimensions)
						Shrink(remove ? from : target, side, depth);
					else if (remove)
					{
						Shrink(newBox, side, depth);
						Shrink(target, side, depth);
						Shrink(from, side, depth);
					}
					else
						Shrink(newBox, side, -depth);

					result.AddPage();
					result.MediaBox.String = "0 0 " + newBox.Width + " " + newBox.Height;
					result.Rect.String = (target.Left - newBox.Left) + " " + (target.Bottom - newBox.Bottom) + " " + (target.Right - newBox.Left) + " " + (target.Top - newBox.Bottom);
					result.AddImageDoc(source, pageNo, from);
				}
				return result.GetData();
			}
		}

		private static ABCpdf11.XRect Copy(ABCpdf11.XRect rect)
		{
			return new ABCpdf11.XRect { String = rect.String };
		}

		/// <summary>Moves the rectangle's edge on that side inwards by depth (outwards when negative).</summary>
		private static void Shrink(ABCpdf11.XRect rect, PageSide side, double depth)
		{
			switch (side)
			{
				case PageSide.TOP: rect.Top -= depth; break;
				case PageSide.BOTTOM: rect.Bottom += depth; break;
				case PageSide.LEFT: rect.Left += depth; break;
				case PageSide.RIGHT: rect.Right -= depth; break;
			}
		}

		/// <summary>The PDF as bytes; the output options are those the engine writes by default.</summary>
		public static byte[] GetPDFBytes(ABCpdf11.Doc doc, bool linearize, bool encrypt, bool compress, bool removeInfo)
		{
			return doc.GetData();
		}

		/// <summary>Whites out the Doc's current Rect on the annotation's page.</summary>
		public static void RedactDoc(CefAnnotation annotation, ABCpdf11.Doc doc)
		{
			if (!annotation.WhiteOut)
				return;
			doc.PageNumber = annotation.Page;
			using (var white = new Bitmap(1, 1))
			{
				white.SetPixel(0, 0, Color.White);
				doc.AddImageBitmap(white, false);
			}
		}
	}
}
