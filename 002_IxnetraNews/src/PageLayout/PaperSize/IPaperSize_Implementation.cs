/*
 * Defines three fixed paper sizes (A4, Letter and Legal) and an editable Custom size behind
 * IPaperSize, and lists one instance of each in Papers.Enum. Each fixed size converts its inch
 * dimensions to layout units on every read and ignores writes. Custom stores its own width and
 * height.
 */
using System;
using System.Drawing.Printing;

namespace Ixnetra.News.PageLayout.PaperSize
{
	public class Papers
	{
		/// <summary>
		/// The order is A4, Letter, Legal, Custom. These are shared static instances, so a width or
		/// height set on the Custom entry is seen by every reader of this array.
		/// </summary>
		public static IPaperSize[] Enum = new IPaperSize[] {
															  new A4(),
															  new Letter(),
															  new Legal(),
															  new Custom()};
	}

	


	// Las siguientes métricas se han obtenido del suplemento de PrintDocument

	[Serializable]
	public class A4 : IPaperSize
	{
		public string Tag { get { return "LBL_PAPER_A4"; } }

		/// <summary>
		/// The setter is empty, so assigning Width or Height on a fixed size has no effect and the
		/// next read returns the converted inch value again.
		/// </summary>
		public UnitX Width { get { return Converter.InchToUnitX(8.27f); } set { } }

		public UnitY Height { get { return Converter.InchToUnitY(11.69f); } set { } }
		public PaperKind Kind {get {return PaperKind.A4;}}

	}

	[Serializable]
	public class Legal : IPaperSize
	{
		public string Tag { get { return "LBL_PAPER_LEGAL"; } }

		public UnitX Width { get { return Converter.InchToUnitX(8.5f); } set { ; } }

		public UnitY Height { get { return Converter.InchToUnitY(14f); } set {  } }
		public PaperKind Kind {get {return PaperKind.Legal;}}

	}

	[Serializable]
	public class Letter : IPaperSize
	{
		public string Tag { get { return "LBL_PAPER_LETTER"; } }

		public UnitX Width { get { return Converter.InchToUnitX(8.5f); } set { ; } }

		public UnitY Height { get { return Converter.InchToUnitY(11f); } set { } }
		public PaperKind Kind {get {return PaperKind.Letter;}}

	}

	[Serializable]
	public class Custom : IPaperSize
	{
		public Custom()
		{
			
		}

		public Custom(UnitX Width, UnitY Height)
		{
			this._width = Width;
			this._height = Height;
		}

		/// <summary>
		/// Field initializers run before either constructor body, so the parameterless Custom
		/// starts at the A4 dimensions and the two-argument constructor then overwrites both.
		/// </summary>
		private UnitX _width = new A4().Width;
		public string Tag { get { return "LBL_PAPER_CUSTOM"; } }
		
		public UnitX Width { get { return this._width; } set { this._width = value;  } }
		
		private UnitY _height = new A4().Height;
		public UnitY Height { get { return this._height; } set { this._height = value;  } }

		public PaperKind Kind {get {return PaperKind.Custom;}}

	}
}
