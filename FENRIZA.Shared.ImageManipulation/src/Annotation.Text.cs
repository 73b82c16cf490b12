using ABCpdf11 = WebSupergoo.ABCpdf11;

namespace FENRIZA.Shared.ImageManipulation
{
	public partial class Annotation
	{
		/// <summary>
		/// Lays the annotation text into doc.Rect in the annotation's font, size and colour, and
		/// returns the rectangle that the text takes.
		/// </summary>
		private ABCpdf11.XRect AddStyledTextAnnotation(ABCpdf11.Doc doc, int page, int pageCount)
		{
			return doc.AddHtml("<font face=\"" + this.AnnotationFontName + "\" pointsize=\"" + this.AnnotationFontSize + "\">" + GetPDFAnnotation(page, pageCount) + "</font>");
		}
	}
}
