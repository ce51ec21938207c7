using System;
using System.Drawing;
using System.Xml.Serialization;

namespace Ixnetra.News.PageLayout
{
	/// <summary>
	/// Represents the X unit.
	/// </summary>
	[ Serializable() ]
	public struct UnitX
	{
		/// <summary>
		/// Stored unit is 1/10000 inch, an integer.
		/// </summary>
		private int Value;
		/// <summary>
		/// Empty unit.
		/// </summary>
		static public UnitX Empty;
		/// <summary>
		/// Unit of the maximum value allowed.
		/// </summary>
		static public UnitX MaxValue;
		/// <summary>
		/// Unit of the minimum value allowed.
		/// </summary>
		static public UnitX MinValue;

		public UnitX( int Value ) 
		{
			this.Value = Value;
		}

		public UnitX( float Value ) 
		{
			// Truncates toward zero: 2.7 becomes 2, -2.7 becomes -2.
			this.Value = (int)Value;
		}

		static public implicit operator int (UnitX x)
		{
			return x.Value;
		}

		static public implicit operator float (UnitX x)
		{
			return x.Value;
		}
		/// <summary>
		/// Add two UnitX.
		/// </summary>
		/// <param name="a">UnitX.</param>
		/// <param name="b">UnitX.</param>
		/// <returns>A UnitX with the value of "a + b".</returns>
		static public UnitX operator + (UnitX a, UnitX b)
		{
			return new UnitX ( a.Value + b.Value );
		}
		/// <summary>
		/// Subtract two UnitX.
		/// </summary>
		/// <param name="a">UnitX.</param>
		/// <param name="b">UnitX.</param>
		/// <returns>A UnitX with the value of "a - b".</returns>
		static public UnitX operator - (UnitX a, UnitX b)
		{
			return new UnitX ( a.Value - b.Value );
		}
		/// <summary>
		/// Divide a UnitX by an int.
		/// </summary>
		/// <param name="a">UnitX.</param>
		/// <param name="b">Int.</param>
		/// <returns>A UnitX with the value of "a / b".</returns>
		static public UnitX operator / (UnitX a, int b)
		{
			// Integer division truncates: 7 / 2 gives 3; dividing by 0 throws.
			return new UnitX ( a.Value / b );
		}
		/// <summary>
		/// Multiply a UnitX by an int.
		/// </summary>
		/// <param name="a">UnitX.</param>
		/// <param name="b">Int.</param>
		/// <returns>A UnitX with the value of "a * b".</returns>
		static public UnitX operator * (UnitX a, int b)
		{
			// Multiplication can overflow int silently in an unchecked context.
			return new UnitX ( a.Value * b );
		}
	}

	/// <summary>
	/// Represents the Y unit.
	/// </summary>
	[ Serializable() ]
	public struct UnitY
	{
		/// <summary>
		/// Same 1/10000 inch integer unit as UnitX, for the vertical axis.
		/// </summary>
		private int Value;
		/// <summary>
		/// Empty unit.
		/// </summary>
		static public UnitY Empty;
		/// <summary>
		/// Unit of the maximum value allowed.
		/// </summary>
		static public UnitY MaxValue;
		/// <summary>
		/// Unit of the minimum value allowed.
		/// </summary>
		static public UnitY MinValue;

		public UnitY( int Value ) 
		{
			this.Value = Value;
		}

		public UnitY( float Value ) 
		{
			// Truncates toward zero, as in UnitX.
			this.Value = (int)Value;
		}


		static public implicit operator int ( UnitY x )
		{
			return x.Value;
		}

		static public implicit operator float ( UnitY x )
		{
			return x.Value;
		}
		/// <summary>
		/// Add two UnitY.
		/// </summary>
		/// <param name="a">UnitY.</param>
		/// <param name="b">UnitY.</param>
		/// <returns>A UnitY with the value of "a + b".</returns>
		static public UnitY operator + (UnitY a, UnitY b)
		{
			return new UnitY ( a.Value + b.Value );
		}
		/// <summary>
		/// Subtract two UnitY.
		/// </summary>
		/// <param name="a">UnitY.</param>
		/// <param name="b">UnitY.</param>
		/// <returns>A UnitY with the value of "a - b".</returns>
		static public UnitY operator - (UnitY a, UnitY b)
		{
			return new UnitY ( a.Value - b.Value );
		}
		/// <summary>
		/// Divide a UnitY by an int.
		/// </summary>
		/// <param name="a">UnitY.</param>
		/// <param name="b">Int.</param>
		/// <returns>A UnitY with the value of "a / b".</returns>
		static public UnitY operator / (UnitY a, int b)
		{
			// Integer division truncates; dividing by 0 throws.
			return new UnitY ( a.Value / b );
		}
		/// <summary>
		/// Multiply a UnitY by an int.
		/// </summary>
		/// <param name="a">UnitY.</param>
		/// <param name="b">Int.</param>
		/// <returns>A UnitY with the value of "a * b".</returns>
		static public UnitY operator * (UnitY a, int b)
		{
			return new UnitY ( a.Value * b );
		}
	}

	/// <summary>
	/// Represents the point unit (a control's location on its page).
	/// </summary>
	[ Serializable() ]
	public struct PointUnit
	{
		/// <summary>
		/// X value (of the UnitX type).
		/// </summary>
		public UnitX X;
		/// <summary>
		/// Y value (of the UnitY type).
		/// </summary>
		public UnitY Y;
		public PointUnit(UnitX x, UnitY y)
		{
			this.X = x;
			this.Y = y;
		}
	}

	/// <summary>
	/// Represents the size unit.
	/// </summary>
	[ Serializable() ]
	public struct SizeUnit
	{
		/// <summary>
		/// Width value (of the UnitX type).
		/// </summary>
		public UnitX Width;
		/// <summary>
		/// Height value (of the UnitY type).
		/// </summary>
		public UnitY Height;
		public SizeUnit(UnitX width, UnitY height)
		{
			this.Height = height;
			this.Width = width;
		}
	}

	/// <summary>
	/// Converts values between units, pixels, inches and centimeters.
	/// </summary>
	public class Converter
	{
		/// <summary>
		/// Instance of the Graphics used by the converter.
		/// </summary>
		private System.Drawing.Graphics g;
	
		/// <summary>
		/// DPI is read from this Graphics on every call, so conversions follow its device.
		/// </summary>
		public Converter(System.Drawing.Graphics graphics)
		{
			this.g = graphics;
		}
	
		/// <summary>
		/// Get the pixel per inch unit on X axis.
		/// </summary>
		/// <returns>Int with the value of the pixel per inch unit on X axis.</returns>
		private int PixelPerInchX()
		{
			// Fractional DPI is truncated before use.
			return (int)g.DpiX;
		}
		/// <summary>
		/// Get the pixel per inch unit on Y axis.
		/// </summary>
		/// <returns>Int with the value of the pixel per inch unit on Y axis.</returns>
		private int PixelPerInchY()
		{
			return (int)g.DpiY;
		}
		
		/// <summary>
		/// Converts a UnitX value into a Pixel value.
		/// </summary>
		/// <param name="x">UnitX unit to convert.</param>
		/// <returns>Int with the converted pixel value.</returns>
		public int UnitToPixelX(UnitX x)
		{
			// Value is multiplied by DPI over 10000, e.g. 10000 units at 96 dpi gives 96; Round uses banker's
			// rounding on decimals.
			return (int)System.Math.Round((decimal)(int) x * PixelPerInchX() / 10000);
		}
		/// <summary>
		/// Converts a UnitY value into a Pixel value.
		/// </summary>
		/// <param name="y">UnitY unit to convert.</param>
		/// <returns>Int with the converted pixel value.</returns>
		public int UnitToPixelY(UnitY y)
		{
			return (int)System.Math.Round((decimal)(int) y * PixelPerInchY() / 10000);
		}

		/// <summary>
		/// Converts a Pixel value into a UnitX value.
		/// </summary>
		/// <param name="PixelX">Int with the pixel value.</param>
		/// <returns>UnitX.</returns>
		public UnitX PixelToUnitX(int PixelX)
		{
			// Multiplies by 10000 over DPI, e.g. 96 pixels at 96 dpi gives 10000 units, the inverse of
			// UnitToPixelX.
			return new UnitX(PixelX * 10000 / PixelPerInchX());
		}
		/// <summary>
		/// Converts a Pixel value into a UnitX value.
		/// </summary>
		/// <param name="PixelX">Float with the pixel value.</param>
		/// <returns>UnitX.</returns>
		public UnitX PixelToUnitX(float PixelX)
		{
			// The float result is truncated by the UnitX constructor.
			return new UnitX(PixelX * 10000 / PixelPerInchX());
		}

		/// <summary>
		/// Converts a Pixel value into a UnitY value.
		/// </summary>
		/// <param name="PixelY">Int with the pixel value.</param>
		/// <returns>UnitY.</returns>
		public UnitY PixelToUnitY(int PixelY)
		{
			return new UnitY(PixelY * 10000 / PixelPerInchY());
		}
		/// <summary>
		/// Converts a Pixel value into a UnitY value.
		/// </summary>
		/// <param name="PixelY">Float with the pixel value.</param>
		/// <returns>UnitY.</returns>
		public UnitY PixelToUnitY(float PixelY)
		{
			return new UnitY(PixelY * 10000 / PixelPerInchY());
		}

		/// <summary>
		/// Converts an Inch value into a UnitX value.
		/// </summary>
		/// <param name="InchX">Float with the Inch value.</param>
		/// <returns>UnitX.</returns>
		static public UnitX InchToUnitX(float InchX)
		{
			// One inch is 10000 units, e.g. 0.5 inch gives 5000; the fraction below one unit is
			// truncated.
			return new UnitX(InchX * 10000);
		}
		/// <summary>
		/// Converts an Inch value into a UnitY value.
		/// </summary>
		/// <param name="InchY">Float with the Inch value.</param>
		/// <returns>UnitY.</returns>
		static public UnitY InchToUnitY(float InchY)
		{
			return new UnitY(InchY * 10000);
		}

		/// <summary>
		/// Converts a Centimeter value into a UnitX value.
		/// </summary>
		/// <param name="CmX">Float with the Centimeter value.</param>
		/// <returns>UnitX.</returns>
		static public UnitX CmToUnitX(float CmX)
		{
			// Divides by 2.54 cm per inch first, e.g. 2.54 cm gives 10000 units, subject to float
			// rounding.
			return InchToUnitX(CmX / 2.54f);
		}
		/// <summary>
		/// Converts a Centimeter value into a UnitY value.
		/// </summary>
		/// <param name="CmY">Float with the Centimeter value.</param>
		/// <returns>UnitY.</returns>
		static public UnitY CmToUnitY(float CmY)
		{
			return InchToUnitY(CmY / 2.54f);
		}

		/// <summary>
		/// Converts a UnitX value into an Inch value.
		/// </summary>
		/// <param name="UnitX">UnitX unit to convert.</param>
		/// <returns>Float with the converted Inch value.</returns>
		static public float UnitToInchX(UnitX UnitX)
		{
			// Exact inverse of InchToUnitX apart from the truncation done there.
			return (float)UnitX / 10000;
		}
		/// <summary>
		/// Converts a UnitY value into an Inch value.
		/// </summary>
		/// <param name="UnitY">UnitY unit to convert.</param>
		/// <returns>Float with the converted Inch value.</returns>
		static public float UnitToInchY(UnitY UnitY)
		{
			return (float)UnitY / 10000;
		}

		/// <summary>
		/// Converts a UnitX value into a Centimeter value.
		/// </summary>
		/// <param name="UnitX">UnitX unit to convert.</param>
		/// <returns>Float with the converted Centimeter value.</returns>
		static public float UnitToCmX(UnitX UnitX)
		{
			// Example: 10000 units gives 1 inch, then 2.54 cm.
			return UnitToInchX(UnitX) * 2.54f ;
		}
		/// <summary>
		/// Converts a UnitY value into a Centimeter value.
		/// </summary>
		/// <param name="UnitY">UnitY unit to convert.</param>
		/// <returns>Float with the converted Centimeter value.</returns>
		static public float UnitToCmY(UnitY UnitY)
		{
			return UnitToInchY(UnitY) * 2.54f ;
		}

		/// <summary>
		/// Converts a UnitX value into a UnitY value.
		/// </summary>
		/// <param name="UnitX">UnitX unit to convert.</param>
		/// <returns>UnitY.</returns>
		static public UnitY UnitXToUnitY(UnitX UnitX)
		{
			// Both axes share the same units per inch, so this returns the same value apart from
			// float rounding.
			return Converter.InchToUnitY( Converter.UnitToInchX(UnitX) );
		}
		/// <summary>
		/// Converts a UnitY value into a UnitX value.
		/// </summary>
		/// <param name="UnitY">UnitY unit to convert.</param>
		/// <returns>UnitX.</returns>
		static public UnitX UnitYToUnitX(UnitY UnitY)
		{
			return Converter.InchToUnitX( Converter.UnitToInchY(UnitY) );
		}
	}
}
