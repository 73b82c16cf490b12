namespace FENRIZA.Shared.ImageManipulation
{
	/// <summary>A change to one page of a PDF: WhiteOut paints the Doc's current Rect white.</summary>
	public class CefAnnotation
	{
		public int Page { get; set; }
		public bool WhiteOut { get; set; }
	}
}
