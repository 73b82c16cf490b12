// Example: stamps two lines on a PNG and on a two-page PDF, and writes the results to the folder
// given (the current folder by default): page.png, page-annotated.tif, doc.pdf, doc-annotated.pdf.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using FENRIZA.Shared.ImageManipulation;
using WebSupergoo.ABCpdf11;

public static class Program
{
	public static void Main(string[] args)
	{
		string folder = args.Length > 0 ? args[0] : ".";
		var settings = new SortedList<string, string>
		{
			{ "Anno_Text", "FILED 12/15/2026||Page {x} of {xx}" },
			{ "Anno_PageSideToApplyAnnotation", "TOP" },
			{ "Anno_AnnotationTextDirection", "LEFT_TO_RIGHT" },
			{ "Anno_FontName", "DejaVu Sans" },
		};

		using (var page = new Bitmap(600, 800))
		{
			page.SetResolution(300, 300);
			using (var gfx = Graphics.FromImage(page))
			{
				gfx.Clear(Color.White);
				gfx.DrawRectangle(Pens.Black, 50, 150, 500, 600);
			}
			page.Save(Path.Combine(folder, "page.png"));
			using (var annotation = new Annotation(File.ReadAllBytes(Path.Combine(folder, "page.png")), settings))
				File.WriteAllBytes(Path.Combine(folder, "page-annotated.tif"), annotation.ApplyAnnotation());
		}

		using (var doc = new Doc())
		{
			for (int i = 1; i <= 2; i++)
			{
				doc.AddPage();
				doc.Rect.String = "72 72 540 720";
				doc.AddHtml("<font face=\"DejaVu Sans\" pointsize=\"24\">Page " + i + "</font>");
			}
			File.WriteAllBytes(Path.Combine(folder, "doc.pdf"), doc.GetData());
		}
		settings.Add("Anno_IsPDF", "true");
		using (var annotation = new Annotation(File.ReadAllBytes(Path.Combine(folder, "doc.pdf")), settings))
			File.WriteAllBytes(Path.Combine(folder, "doc-annotated.pdf"), annotation.ApplyAnnotation());
		Console.WriteLine("Written to " + Path.GetFullPath(folder));
	}
}
