using System.ComponentModel;
using System.Windows.Forms;

namespace Ixnetra.UI.Controls
{
	/// <summary>
	/// A numeric field whose value is a measure in the unit it carries (the page setup's paper
	/// and margin sizes).
	/// </summary>
	public class eUpDown : System.Windows.Forms.NumericUpDown
	{
		private Units _unit = Units.Centimeters;

		public eUpDown()
		{
		}

		/// <summary>
		/// The unit of Value; the caller converts when the unit changes.
		/// </summary>
		[DefaultValue(Units.Centimeters)]
		public Units Unit
		{
			get { return _unit; }
			set { _unit = value; }
		}
	}
}
