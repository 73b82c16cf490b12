// Stand-in for the ABCpdf PDF engine (commercial, not served by any registry): a rectangle in PDF
// points, origin at the bottom left. Only the members the project calls.
using System;
using System.Globalization;

namespace WebSupergoo.ABCpdf11
{
	public class XRect
	{
		private double _left, _bottom, _right, _top;
		internal Action<XRect> Changed;

		public double Left { get { return _left; } set { _left = value; OnChanged(); } }
		public double Bottom { get { return _bottom; } set { _bottom = value; OnChanged(); } }
		public double Right { get { return _right; } set { _right = value; OnChanged(); } }
		public double Top { get { return _top; } set { _top = value; OnChanged(); } }

		/// <summary>Setting the width moves the right edge.</summary>
		public double Width { get { return _right - _left; } set { Right = _left + value; } }

		/// <summary>Setting the height moves the top edge.</summary>
		public double Height { get { return _top - _bottom; } set { Top = _bottom + value; } }

		/// <summary>"left bottom right top".</summary>
		public string String
		{
			get { return string.Format(CultureInfo.InvariantCulture, "{0} {1} {2} {3}", _left, _bottom, _right, _top); }
			set
			{
				var parts = value.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
				_left = double.Parse(parts[0], CultureInfo.InvariantCulture);
				_bottom = double.Parse(parts[1], CultureInfo.InvariantCulture);
				_right = double.Parse(parts[2], CultureInfo.InvariantCulture);
				_top = double.Parse(parts[3], CultureInfo.InvariantCulture);
				OnChanged();
			}
		}

		private void OnChanged()
		{
			if (Changed != null) Changed(this);
		}
	}

	/// <summary>
	/// The transform applied to what is added next: each call acts after the earlier ones.
	/// </summary>
	public class XTransform
	{
		// x' = A x + C y + E, y' = B x + D y + F
		internal double A = 1, B, C, D = 1, E, F;

		public void Reset()
		{
			A = 1; B = 0; C = 0; D = 1; E = 0; F = 0;
		}

		/// <summary>Rotates anticlockwise by angle degrees about (x, y).</summary>
		public void Rotate(double angle, double x, double y)
		{
			double r = angle * Math.PI / 180, cos = Math.Cos(r), sin = Math.Sin(r);
			Translate(-x, -y);
			Append(cos, sin, -sin, cos, 0, 0);
			Translate(x, y);
		}

		public void Translate(double x, double y)
		{
			Append(1, 0, 0, 1, x, y);
		}

		private void Append(double a, double b, double c, double d, double e, double f)
		{
			double na = a * A + c * B, nb = b * A + d * B, nc = a * C + c * D, nd = b * C + d * D;
			double ne = a * E + c * F + e, nf = b * E + d * F + f;
			A = na; B = nb; C = nc; D = nd; E = ne; F = nf;
		}
	}
}
