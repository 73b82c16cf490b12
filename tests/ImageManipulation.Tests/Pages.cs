using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using FENRIZA.Shared.ImageManipulation;
using WebSupergoo.ABCpdf11;

/// <summary>
/// Pages to annotate and ways to look at the results.
/// </summary>
public static class Pages
{
	public const int Width = 1200, Height = 1500;

	/// <summary>A white 300 DPI page with a black frame 200 px in from each edge, as TIFF bytes.</summary>
	public static byte[] FramedPage()
	{
		using (var page = new Bitmap(Width, Height))
		{
			page.SetResolution(300, 300);
			using (var gfx = Graphics.FromImage(page))
			{
				gfx.Clear(Color.White);
				gfx.DrawRectangle(new Pen(Color.Black, 4), 200, 200, Width - 400, Height - 400);
			}
			return ImageHelper.CompressTiff(page, true);
		}
	}

	public static SortedList<string, string> Settings(params string[] keysAndValues)
	{
		var settings = new SortedList<string, string> { { "Anno_Text", "X" }, { "Anno_FontName", "DejaVu Sans" } };
		for (int i = 0; i < keysAndValues.Length; i += 2)
			settings[keysAndValues[i]] = keysAndValues[i + 1];
		return settings;
	}

	public static Bitmap Read(byte[] image)
	{
		return new Bitmap(new MemoryStream(image));
	}

	public static bool IsDark(Bitmap image, int x, int y)
	{
		return image.GetPixel(x, y).GetBrightness() < 0.5;
	}

	/// <summary>The share of dark pixels in the rectangle.</summary>
	public static double DarkShare(Bitmap image, Rectangle area)
	{
		int dark = 0;
		for (int x = area.Left; x < area.Right; x++)
			for (int y = area.Top; y < area.Bottom; y++)
				if (IsDark(image, x, y)) dark++;
		return (double)dark / (area.Width * area.Height);
	}

	/// <summary>A Letter PDF of the given number of pages, each saying "Body N" in its middle.</summary>
	public static byte[] Pdf(int pageCount)
	{
		using (var doc = new Doc())
		{
			for (int i = 1; i <= pageCount; i++)
			{
				doc.AddPage();
				doc.Rect.String = "72 72 540 400";
				doc.AddHtml("<font face=\"DejaVu Sans\" pointsize=\"20\">Body " + i + "</font>");
			}
			return doc.GetData();
		}
	}

	/// <summary>
	/// A three-page Letter PDF, each page with a top, a body and a bottom line. Page 2 is drawn
	/// sideways on a landscape page that carries /Rotate, so that a reader shows it upright.
	/// </summary>
	public static byte[] PdfWithATurnedPage(int rotate)
	{
		using (var doc = new Doc())
		{
			for (int i = 1; i <= 3; i++)
			{
				doc.AddPage();
				doc.MediaBox.String = i == 2 ? "0 0 792 612" : "0 0 612 792";
				doc.Transform.Reset();
				if (i == 2)
				{
					doc.Transform.Rotate(rotate, 0, 0);
					doc.Transform.Translate(rotate == 90 ? 792 : 0, rotate == 90 ? 0 : 612);
				}
				foreach (var line in new[] { (700, "Top line "), (380, "Body "), (40, "Bottom line ") })
				{
					doc.Rect.String = "72 " + line.Item1 + " 540 " + (line.Item1 + 40);
					doc.AddHtml("<font face=\"DejaVu Sans\" pointsize=\"20\">" + line.Item2 + i + "</font>");
				}
			}
			using (var turned = PdfSharp.Pdf.IO.PdfReader.Open(new MemoryStream(doc.GetData()), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify))
			{
				turned.Pages[1].Elements.SetInteger("/Rotate", rotate);
				var stream = new MemoryStream();
				turned.Save(stream);
				return stream.ToArray();
			}
		}
	}

	/// <summary>The text of one page, as a PDF reader (poppler's pdftotext) reads it.</summary>
	public static string PdfText(byte[] pdf, int page)
	{
		return Run("pdftotext", "-f " + page + " -l " + page + " {0} -", pdf, out _);
	}

	/// <summary>One page drawn at 72 DPI, one pixel a point.</summary>
	public static Bitmap Render(byte[] pdf, int page)
	{
		string output = Path.GetTempFileName();
		Run("pdftoppm", "-png -r 72 -singlefile -f " + page + " -l " + page + " {0} " + output, pdf, out _);
		return new Bitmap(new MemoryStream(File.ReadAllBytes(output + ".png")));
	}

	private static string Run(string program, string arguments, byte[] pdf, out int exitCode)
	{
		string file = Path.GetTempFileName();
		File.WriteAllBytes(file, pdf);
		var start = new ProcessStartInfo(program, string.Format(arguments, file)) { RedirectStandardOutput = true, UseShellExecute = false };
		using (var process = Process.Start(start))
		{
			string text = process.StandardOutput.ReadToEnd();
			process.WaitForExit();
			exitCode = process.ExitCode;
			if (exitCode != 0) throw new InvalidOperationException(program + " could not read the PDF");
			return text;
		}
	}
}
