namespace FENRIZA.Shared.ImageManipulation
{
	/// <summary>The page edge the annotation goes on; NONE places it at XLoc, YLoc.</summary>
	public enum PageSide
	{
		TOP,
		BOTTOM,
		LEFT,
		RIGHT,
		NONE
	}

	public enum TextDirection
	{
		LEFT_TO_RIGHT,
		RIGHT_TO_LEFT,
		TOP_TO_BOTTOM,
		BOTTOM_TO_TOP
	}

	/// <summary>Where the logo goes, before or after the text.</summary>
	public enum ImageLocation
	{
		BEFORETEXT,
		AFTERTEXT
	}

	/// <summary>Who asks for the annotation.</summary>
	public enum annoImageRequestLocation
	{
		WindowsClient = 1,
		WebClient = 2,
		Service = 3
	}
}
