// Stand-in for the ABCpdf PDF engine (commercial, not served by any registry): a document with a
// current page, a rectangle and a transform for what is added next. The PDF work is handed on to
// PDFsharp; fonts come from DejaVu (fonts-dejavu-core).
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;

namespace WebSupergoo.ABCpdf11
{
	public class Doc : IDisposable
	{
		private PdfDocument _pdf = new PdfDocument();
		private int _pageNumber;
		// The PDF as last read or saved; null once the document has changed since.
		private byte[] _saved;

		static Doc()
		{
			if (GlobalFontSettings.FontResolver == null)
				GlobalFontSettings.FontResolver = new DejaVuFontResolver();
		}

		public Doc()
		{
			Rect = new XRect { String = "0 0 612 792" };
			Transform = new XTransform();
		}

		/// <summary>Where the next text or image goes, before the transform.</summary>
		public XRect Rect { get; set; }

		public XTransform Transform { get; private set; }

		public int PageCount { get { return _pdf.PageCount; } }

		public int PageNumber
		{
			get { return _pageNumber; }
			set
			{
				if (value < 1 || value > _pdf.PageCount) throw new ArgumentOutOfRangeException("value");
				_pageNumber = value;
			}
		}

		/// <summary>The ID of the current page.</summary>
		public int Page { get { return _pageNumber; } }

		/// <summary>The current page's media box; setting it resizes the page.</summary>
		public XRect MediaBox
		{
			get
			{
				var box = CurrentPage.MediaBox;
				var rect = new XRect();
				rect.String = string.Join(" ", new[] { box.X1, box.Y1, box.X2, box.Y2 }.Select(v => v.ToString(System.Globalization.CultureInfo.InvariantCulture)));
				rect.Changed = r =>
				{
					CurrentPage.MediaBox = new PdfRectangle(new XPoint(r.Left, r.Bottom), new XPoint(r.Right, r.Top));
					_saved = null;
				};
				return rect;
			}
		}

		public void Read(byte[] data)
		{
			_pdf = PdfReader.Open(new MemoryStream(data), PdfDocumentOpenMode.Modify);
			_pageNumber = _pdf.PageCount > 0 ? 1 : 0;
			_saved = data;
		}

		/// <summary>Adds a page of the current page's size (Letter when there is none) and makes it current.</summary>
		public int AddPage()
		{
			var size = _pageNumber > 0 ? MediaBox : new XRect { String = "0 0 612 792" };
			var page = _pdf.AddPage();
			_saved = null;
			page.MediaBox = new PdfRectangle(new XPoint(0, 0), new XPoint(size.Width, size.Height));
			_pageNumber = _pdf.PageCount;
			return _pageNumber;
		}

		/// <summary>Only "/Rotate" of a page is read.</summary>
		public int GetInfoInt(int id, string type)
		{
			return type == "/Rotate" ? _pdf.Pages[id - 1].Elements.GetInteger("/Rotate") : 0;
		}

		/// <summary>
		/// Lays out styled text in Rect: a font tag's face, pointsize and color, lines broken at BR.
		/// Returns the rectangle the text takes, or null when there is no text.
		/// </summary>
		public XRect AddHtml(string html)
		{
			string face = Attribute(html, "face") ?? "Times New Roman";
			double size = double.Parse(Attribute(html, "pointsize") ?? "12", System.Globalization.CultureInfo.InvariantCulture);
			var color = Color.FromName(Attribute(html, "color") ?? "black");
			var lines = Regex.Split(html, "<br\\s*/?>", RegexOptions.IgnoreCase)
				.Select(l => WebUtility.HtmlDecode(Regex.Replace(l, "<[^>]*>", "")))
				.Where(l => l.Length > 0).ToList();
			if (lines.Count == 0) return null;
			var font = new XFont(face, size);
			var brush = new XSolidBrush(XColor.FromArgb(color.A, color.R, color.G, color.B));
			double lineHeight = font.GetHeight(), width = 0;
			Draw(gfx =>
			{
				for (int i = 0; i < lines.Count; i++)
				{
					width = Math.Max(width, gfx.MeasureString(lines[i], font).Width);
					gfx.DrawString(lines[i], font, brush, Rect.Left, -Rect.Top + i * lineHeight, XStringFormats.TopLeft);
				}
			});
			return new XRect { Left = Rect.Left, Top = Rect.Top, Right = Rect.Left + width, Bottom = Rect.Top - lines.Count * lineHeight };
		}

		private static string Attribute(string html, string name)
		{
			var matches = Regex.Matches(html, name + "\\s*=\\s*\"([^\"]*)\"", RegexOptions.IgnoreCase);
			return matches.Count == 0 ? null : matches[matches.Count - 1].Groups[1].Value;
		}

		/// <summary>Draws the bitmap stretched over Rect.</summary>
		public void AddImageBitmap(Bitmap bitmap, bool transparent)
		{
			var png = new MemoryStream();
			bitmap.Save(png, System.Drawing.Imaging.ImageFormat.Png);
			png.Position = 0;
			using (var image = XImage.FromStream(png))
				Draw(gfx => gfx.DrawImage(image, Rect.Left, -Rect.Top, Rect.Width, Rect.Height));
		}

		/// <summary>Draws the part sourceRect (the whole page when null) of another document's page, unturned by its /Rotate, into Rect.</summary>
		public void AddImageDoc(Doc source, int page, XRect sourceRect)
		{
			var box = source._pdf.Pages[page - 1].MediaBox;
			sourceRect = sourceRect ?? new XRect { Left = box.X1, Bottom = box.Y1, Right = box.X2, Top = box.Y2 };
			byte[] data = source._saved ?? source.GetData();
			if (source.GetInfoInt(page, "/Rotate") != 0)
			{
				// The page's content is drawn as it stands, not turned by /Rotate as a reader (and PDFsharp's form) shows it.
				using (var unturned = PdfReader.Open(new MemoryStream(data), PdfDocumentOpenMode.Modify))
				{
					unturned.Pages[page - 1].Elements.Remove("/Rotate");
					var stream = new MemoryStream();
					unturned.Save(stream, false);
					data = stream.ToArray();
				}
			}
			using (var form = XPdfForm.FromStream(new MemoryStream(data)))
			{
				form.PageNumber = page;
				double sx = Rect.Width / sourceRect.Width, sy = Rect.Height / sourceRect.Height;
				Draw(gfx =>
				{
					gfx.IntersectClip(new PdfSharp.Drawing.XRect(Rect.Left, -Rect.Top, Rect.Width, Rect.Height));
					gfx.DrawImage(form, Rect.Left - (sourceRect.Left - box.X1) * sx, -(Rect.Top + (box.Y2 - sourceRect.Top) * sy), box.Width * sx, box.Height * sy);
				});
			}
		}

		/// <summary>The PDF as bytes; the document is read back from them, so work on it can go on.</summary>
		public byte[] GetData()
		{
			var stream = new MemoryStream();
			_pdf.Save(stream, false);
			byte[] data = stream.ToArray();
			int pageNumber = _pageNumber;
			_pdf.Dispose();
			_pdf = PdfReader.Open(new MemoryStream(data), PdfDocumentOpenMode.Modify);
			_pageNumber = pageNumber;
			_saved = data;
			return data;
		}

		public void Dispose()
		{
			_pdf.Dispose();
		}

		private PdfPage CurrentPage
		{
			get
			{
				if (_pageNumber == 0) AddPage();
				return _pdf.Pages[_pageNumber - 1];
			}
		}

		/// <summary>
		/// Draws on the current page in Rect's coordinates with y turned downwards (a point (x, y)
		/// is drawn at (x, -y)), through Transform.
		/// </summary>
		private void Draw(Action<XGraphics> draw)
		{
			var page = CurrentPage;
			double height = page.MediaBox.Y2;
			using (var gfx = XGraphics.FromPdfPage(page, XGraphicsPdfPageOptions.Append))
			{
				var t = Transform;
				gfx.MultiplyTransform(new XMatrix(t.A, -t.B, -t.C, t.D, t.E, height - t.F), XMatrixOrder.Prepend);
				draw(gfx);
			}
			_saved = null;
		}

		private class DejaVuFontResolver : IFontResolver
		{
			private const string Folder = "/usr/share/fonts/truetype/dejavu/";

			public FontResolverInfo ResolveTypeface(string familyName, bool bold, bool italic)
			{
				return new FontResolverInfo(bold ? "DejaVuSans-Bold" : "DejaVuSans");
			}

			public byte[] GetFont(string faceName)
			{
				return File.ReadAllBytes(Folder + faceName + ".ttf");
			}
		}
	}
}
