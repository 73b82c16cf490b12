/*
 * Tests the PDF path of Annotation. Each test builds a PDF with Pages and passes it to Annotate,
 * which creates an Annotation from the bytes and the settings and calls ApplyAnnotation. The
 * result is then read back in one of three ways: as pdftotext text, as a 72 DPI pdftoppm render,
 * or as an ABCpdf MediaBox width. The removal tests give the annotated bytes, with the same
 * settings, to a second Annotation and call RemoveAnnotation.
 */
using System.Drawing;
using FENRIZA.Shared.ImageManipulation;
using WebSupergoo.ABCpdf11;
using Xunit;

public class PdfTests
{
	private static byte[] Annotate(byte[] pdf, params string[] settings)
	{
		using (var annotation = new Annotation(pdf, Pages.Settings(settings)))
			return annotation.ApplyAnnotation();
	}

	/// <summary>
	/// In the first row every page is stamped. In the second, PDFPage 2 stamps only page 2. In the
	/// third, the first-page-only flag stamps only page 1 while PDFPage stays 0.
	/// </summary>
	[Theory]
	[InlineData("0", "false", true, true)]
	[InlineData("2", "false", false, true)]
	[InlineData("0", "true", true, false)]
	public void TheStampGoesOnTheChosenPages(string pdfPage, string firstPageOnly, bool onFirst, bool onSecond)
	{
		// {x} and {xx} are expected to become the page number and the page count, so page 1 of
		// this two-page PDF reads "Page 1 of 2".
		byte[] result = Annotate(Pages.Pdf(2), "Anno_IsPDF", "true", "Anno_Text", "FILED||Page {x} of {xx}",
			"Anno_PDFPage", pdfPage, "Anno_ImprintStampFirstPageOnly", firstPageOnly);

		Assert.Equal(onFirst, Pages.PdfText(result, 1).Contains("Page 1 of 2"));
		Assert.Equal(onSecond, Pages.PdfText(result, 2).Contains("Page 2 of 2"));
		// Page 2 must keep its own body text whether or not it was stamped.
		Assert.Contains("Body 2", Pages.PdfText(result, 2));
	}

	[Theory]
	[InlineData(90)]
	[InlineData(270)]
	public void APageTurnedByRotateIsStampedUprightAsAReaderShowsIt(int rotate)
	{
		byte[] result = Annotate(Pages.PdfWithATurnedPage(rotate), "Anno_IsPDF", "true", "Anno_Text", "FILED");

		for (int page = 1; page <= 3; page++)
		{
			string text = Pages.PdfText(result, page);
			int stamp = text.IndexOf("FILED"), top = text.IndexOf("Top line " + page), body = text.IndexOf("Body " + page), bottom = text.IndexOf("Bottom line " + page);
			// pdftotext lists text from top to bottom as a reader shows the page. The stamp
			// therefore has to come before the top line on every page, including the turned page
			// 2, for the stamp to count as upright above the content.
			Assert.True(stamp >= 0 && stamp < top && top < body && body < bottom, text);
		}
	}

	[Fact]
	public void TheMarginIsAddedAndTakenOffAgain()
	{
		var settings = new[] { "Anno_IsPDF", "true", "Anno_PreserveOriginalImageDimensions", "false", "Anno_PageSideToApplyAnnotation", "LEFT" };
		byte[] annotated = Annotate(Pages.Pdf(1), settings);
		byte[] removed;
		using (var annotation = new Annotation(annotated, Pages.Settings(settings)))
			removed = annotation.RemoveAnnotation();

		Assert.True(PageWidth(annotated) > 612);
		// xUnit rounds both widths to one decimal place before comparing them, so the restored
		// page must be Letter width again.
		Assert.Equal(612, PageWidth(removed), 1);
		using (var page = Pages.Render(removed, 1))
			Assert.Equal(0, Pages.DarkShare(page, new Rectangle(0, 0, 60, 792)));
		Assert.Contains("Body 1", Pages.PdfText(removed, 1));
	}

	[Fact]
	public void RemovingWithoutAMarginWhitesOutTheText()
	{
		var settings = new[] { "Anno_IsPDF", "true", "Anno_AddWhiteSpace", "false", "Anno_FontSize", "20" };
		byte[] annotated = Annotate(Pages.Pdf(1), settings);
		byte[] removed;
		using (var annotation = new Annotation(annotated, Pages.Settings(settings)))
			removed = annotation.RemoveAnnotation();

		using (var page = Pages.Render(annotated, 1))
			Assert.True(Pages.DarkShare(page, new Rectangle(0, 0, 40, 30)) > 0);
		using (var page = Pages.Render(removed, 1))
		{
			Assert.Equal(0, Pages.DarkShare(page, new Rectangle(0, 0, 40, 30)));
			Assert.True(Pages.DarkShare(page, new Rectangle(72, 392, 200, 30)) > 0);
		}
	}

	private static double PageWidth(byte[] pdf)
	{
		using (var doc = new Doc())
		{
			doc.Read(pdf);
			return doc.MediaBox.Width;
		}
	}
}
