// Stand-in for the ImagXpress imaging SDK (commercial, not served by any registry), with only the
// members the project calls. Its runtime licence check always refuses: no unlock code is accepted,
// so no image is loaded or saved through it.
using System;
using System.IO;

namespace Accusoft.ImagXpressSdk
{
	public enum LicenseEditionType { Standard, Professional, Collection }

	public enum ImageXFormat { Tiff }

	public enum Compression { Default, Ccitt4 }

	public class ImagXpressException : Exception
	{
		public ImagXpressException(string message) : base(message) { }
	}

	public class Licensing
	{
		internal bool Unlocked { get; private set; }

		public LicenseEditionType LicenseEditionChoice { get; set; }

		/// <summary>The runtime licence check: this stand-in has no valid codes and refuses all.</summary>
		public void UnlockRuntime(int code1, int code2, int code3, int code4)
		{
			throw new ImagXpressException("The ImagXpress runtime licence was refused.");
		}
	}

	public class ImagXpress : IDisposable
	{
		public ImagXpress()
		{
			Licensing = new Licensing();
		}

		public Licensing Licensing { get; private set; }

		public void Dispose() { }
	}

	public class TiffOptions
	{
		public Compression Compression { get; set; }
	}

	public class SaveOptions
	{
		public SaveOptions()
		{
			Tiff = new TiffOptions();
		}

		public ImageXFormat Format { get; set; }
		public TiffOptions Tiff { get; private set; }
	}

	public class ImageX : IDisposable
	{
		private ImageX() { }

		/// <summary>Loading needs an unlocked runtime, which this stand-in never has.</summary>
		public static ImageX FromFile(ImagXpress imagXpress, string fileName)
		{
			if (!imagXpress.Licensing.Unlocked)
				throw new ImagXpressException("The ImagXpress runtime is not unlocked.");
			return new ImageX();
		}

		public void SaveStream(Stream stream, SaveOptions options)
		{
			throw new ImagXpressException("The ImagXpress runtime is not unlocked.");
		}

		public void Dispose() { }
	}
}
