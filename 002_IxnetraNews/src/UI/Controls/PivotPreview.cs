/*
 * Paints a small diagram of how a table, a graph and a drill pane share an area, given a
 * LayoutPosition for each. Callers set the three public positions, either directly or through
 * Preview, and the control repaints on Preview, on resize and on any paint request. Painting first
 * rejects invalid combinations through CheckRestrictions. It then tries the six orderings of the
 * positions in FindPositions until one yields rectangles, and maps that ordering's placeholder
 * digits back to the localized labels with ReplaceLetras. The result of the last paint is kept in
 * a flag that IsOK reports.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.ComponentModel;
using System.Drawing;
using System.Security;
using System.Windows.Forms;
using Ixnetra.UI.Controls;

namespace Ixnetra.News.UI.Controls
{
	public class PivotPreview : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.Container components = null;

		#region Variables
		/// <summary>
		/// Remove leaves a pane out of the layout. All three start removed, which CheckRestrictions
		/// rejects, so a fresh control paints N/A until positions are set.
		/// </summary>
		public LayoutPosition TablePosition = LayoutPosition.Remove;
		public LayoutPosition GraphPosition = LayoutPosition.Remove;
		public LayoutPosition DrillPosition = LayoutPosition.Remove;

		/// <summary>
		/// Outcome of the most recent paint. It is cleared at the start of a layout attempt and by
		/// DrawNotAvailable, and set again only once the rectangles and labels are drawn; it is
		/// true before the first paint.
		/// </summary>
		private bool _ret = true;
		/// <summary>
		/// Labels drawn inside the rectangles, fetched once when the control is constructed;
		/// ReplaceLetras puts them in place of the placeholder digits 1, 2 and 3.
		/// </summary>
		private string _letterTable = Ixnetra.News.Resources.Tx.Get("LBL_LETTER_TABLE");
		private string _letterGraph = Ixnetra.News.Resources.Tx.Get("LBL_LETTER_GRAPH");
		private string _letterDrill = Ixnetra.News.Resources.Tx.Get("LBL_LETTER_DRILL");
		#endregion

		#region Constructeurs
		public PivotPreview()
		{
			InitializeComponent();
		}
		#endregion

		#region Propriétés
		/// <summary>
		/// Reflects the last paint, not the current positions, so reading it right after setting
		/// positions and before a repaint returns the previous outcome.
		/// </summary>
		public bool IsOK
		{
			get{ return _ret; }
		}
		#endregion



		#region Méthodes
		/// <summary>
		/// Only requests a repaint; the layout is worked out in the Paint handler, so IsOK changes
		/// after the control next paints.
		/// </summary>
		public void Preview()
		{
			this.Invalidate();
		}
		public void Preview(LayoutPosition Table, LayoutPosition Graph, LayoutPosition Drill)
		{
			TablePosition = Table;
			GraphPosition = Graph;
			DrillPosition = Drill;
		    
			this.Invalidate();
		}
		#endregion

		#region Code généré par le Concepteur de composants
		
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.Name = "PivotPreview";

			this.Resize += new System.EventHandler(this.PivotPreview_Resize);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.PivotPreview_Paint);
		}
		#endregion
		private void PivotPreview_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			Graphics g= e.Graphics;
			g.Clear(Color.White);

			Pen p= new Pen(Color.Black, 1);
			// Width-1 and Height-1 keep the right and bottom border lines inside the control,
			// because DrawRectangle draws one pixel past the given width and height.
			Rectangle bound= new Rectangle(0, 0, this.Width-1, this.Height-1);
			g.DrawRectangle(p, bound);

			if(!CheckRestrictions())
			{
				DrawNotAvailable(g, bound);
				return;
			}

			// r stays null when no ordering is accepted, and the null check below relies on that
			// to fall back to N/A.
			RectangleF[]r=null;
			string[]letras= new string[3];
			_ret= false;

			// Each branch passes the positions in a different order, and FindPositions writes
			// digits meaning first, second and third argument, so the ReplaceLetras call lists the
			// labels in that same order. Example: Table=Left, Graph=Up, Drill=Down succeeds here,
			// giving the table the left half, the graph the top right and the drill the bottom
			// right.
			if(FindPositions(this.TablePosition, this.GraphPosition, this.DrillPosition, ref r, ref letras))
			{
				ReplaceLetras(ref letras, _letterTable, _letterGraph, _letterDrill);
			}
			else if(FindPositions(this.TablePosition, this.DrillPosition, this.GraphPosition, ref r, ref letras))
			{
				ReplaceLetras(ref letras, _letterTable, _letterDrill, _letterGraph);
			}
			else if(FindPositions(this.GraphPosition, this.TablePosition, this.DrillPosition, ref r, ref letras))
			{
				ReplaceLetras(ref letras, _letterGraph, _letterTable, _letterDrill);
			}
			else if(FindPositions(this.GraphPosition, this.DrillPosition, this.TablePosition, ref r, ref letras))
			{
				ReplaceLetras(ref letras, _letterGraph, _letterDrill, _letterTable);
			}
			else if(FindPositions(this.DrillPosition, this.TablePosition, this.GraphPosition, ref r, ref letras))
			{
				// Example: Table=Up, Graph=Right, Drill=Remove fails the four orderings led by a
				// visible pane, since those need all three present, and lands here; Table takes
				// the left half and Graph the right, the split chosen by Graph's Right position.
				ReplaceLetras(ref letras, _letterDrill, _letterTable, _letterGraph);
			}
			else if(FindPositions(this.DrillPosition, this.GraphPosition, this.TablePosition, ref r, ref letras))
			{
				ReplaceLetras(ref letras, _letterDrill, _letterGraph, _letterTable);
			}

			if( r==null)
			{
				DrawNotAvailable(g, bound);
				return;
			}
			g.DrawRectangles(p, r);
			
			StringFormat format= new StringFormat();
			format.Alignment = StringAlignment.Center;
			format.LineAlignment= StringAlignment.Center;

			// letras always has three slots, but r may hold one or two rectangles, and a slot is
			// filled only when its rectangle exists, so these null checks also keep r[1] and r[2]
			// from being read past the end.
			if(letras[0]!=null)
			{
				g.DrawString(letras[0], new Font("Tahoma", 9), new SolidBrush(p.Color), r[0], format);
			}
			if(letras[1]!=null)
			{
				g.DrawString(letras[1], new Font("Tahoma", 9), new SolidBrush(p.Color), r[1], format);
			}
			if(letras[2]!=null)
			{
				g.DrawString(letras[2], new Font("Tahoma", 9), new SolidBrush(p.Color), r[2], format);
			}
			_ret= true;
		}


		/// <summary>
		/// Fails when all three positions are equal, all removed included, or when any two panes
		/// share a position other than Remove. Several panes may be Remove at once, so
		/// Table=Remove, Graph=Remove, Drill=Up passes.
		/// </summary>
		private bool CheckRestrictions()
		{
			if(this.TablePosition == this.GraphPosition && this.TablePosition== this.DrillPosition)
			{
				return false;
			}
			else if(this.TablePosition == this.GraphPosition && this.TablePosition!=LayoutPosition.Remove
				|| this.TablePosition == this.DrillPosition &&this.TablePosition!=LayoutPosition.Remove
				|| this.GraphPosition == this.DrillPosition &&this.DrillPosition!=LayoutPosition.Remove)
			{
				return false;
			}

			return true;
		}
		/// <summary>
		/// Also clears the IsOK flag, so every path that shows N/A reports failure.
		/// </summary>
		private void DrawNotAvailable(Graphics g, Rectangle bound)
		{
			StringFormat format= new StringFormat();
			format.Alignment = StringAlignment.Center;
			format.LineAlignment= StringAlignment.Center;
			g.DrawString("N/A", new Font("Tahoma", 9), new SolidBrush(Color.Black), bound, format);
			_ret= false;
		}
		/// <summary>
		/// Rewrites each filled slot in place, turning the digits into the labels for the current
		/// argument order; null slots are skipped.
		/// </summary>
		private void ReplaceLetras(ref string[]l, string letra1, string letra2, string letra3)
		{
			for(int i=0; i<l.Length; i++)
			{
				if(l[i]!=null)
				{
					l[i]= l[i].Replace("1", letra1);
					l[i]= l[i].Replace("2", letra2);
					l[i]= l[i].Replace("3", letra3);
				}
			}
		}
		/// <summary>
		/// Fills r with one to three rectangles and letras with digits naming which argument owns
		/// each rectangle, or returns false when this ordering gives no layout. It does not itself
		/// check for two panes sharing a position and relies on CheckRestrictions having passed.
		/// </summary>
		private bool FindPositions(LayoutPosition first, LayoutPosition second, LayoutPosition third, ref RectangleF[]r, ref string[]letras)
		{
			if(first== LayoutPosition.Remove && second== LayoutPosition.Remove && third == LayoutPosition.Remove)
			{
				return false;
			}
			else if( second == LayoutPosition.Remove &&third == LayoutPosition.Remove)
			{
				// Only first is visible, so it takes the whole bordered area.
				r= new RectangleF[1];
				r[0]= new Rectangle(0, 0, this.Width-1, this.Height-1);
				letras[0]= "1";
				return true;
			}
			switch (first)
			{
				// With first removed, a visible second or third gets the whole area alone, and
				// when both are visible they split it in halves, third on its side of second.
				case LayoutPosition.Remove:
					if(second == LayoutPosition.Remove)
					{
						r= new RectangleF[1];
						r[0]= new Rectangle(0, 0, this.Width-1, this.Height-1);
						letras[0]= "3";
						return true;
					}
					else if(third == LayoutPosition.Remove)
					{
						r= new RectangleF[1];
						r[0]= new Rectangle(0, 0, this.Width-1, this.Height-1);
						letras[0]= "2";
						return true;
					}
					r= new RectangleF[2];
					if(third==LayoutPosition.Right || third ==LayoutPosition.Left)
					{
						// Side-by-side halves meeting at Width/2; with Width 200 and Height 100
						// they are (0,0,100,100) and (100,0,99,99).
						r[0]= new Rectangle(0,0,this.Width/2,this.Height);
						r[1]= new Rectangle(this.Width/2,0,this.Width/2-1,this.Height-1);
						if(third==LayoutPosition.Right)
						{
							letras[0]= "2";
							letras[1]= "3";
						}
						else
						{
							letras[0]= "3";
							letras[1]= "2";
						}
					}
					else
					{
						// Stacked halves, used whenever third is neither Left nor Right, the top
						// half first.
						r[0]= new Rectangle(0,0,this.Width-1,this.Height/2);
						r[1]= new Rectangle(0,this.Height/2,this.Width-1,this.Height/2-1);
						if(third==LayoutPosition.Down)
						{
							letras[0]= "2";
							letras[1]= "3";
						}
						else
						{
							letras[0]= "3";
							letras[1]= "2";
						}
					}
					return true;
				// A three-way layout needs all three present and the other two off the opposite
				// side; first takes the half on its side and the others stack in the other
				// half, second on its side of third when Down (Right), else on the other.
				case LayoutPosition.Right: 
					if(second == LayoutPosition.Left || third==LayoutPosition.Left ||
						second == LayoutPosition.Remove || third ==LayoutPosition.Remove)
					{
						return false;
					}
					r= new RectangleF[3];
					// r[0] is the right half for first, r[1] the bottom-left cell and r[2] the
					// top-left cell.
					r[0]= new Rectangle(this.Width/2, 0, this.Width/2-1, this.Height-1);
					r[1]= new Rectangle(0, this.Height/2, this.Width/2, this.Height/2-1);
					r[2]= new Rectangle(0, 0, this.Width/2, this.Height/2);
					letras[0]= "1";
					if(second==LayoutPosition.Down )
					{
						letras[1]= "2";
						letras[2]= "3";
					}
					else
					{
						letras[2]= "2";
						letras[1]= "3";
					}
					return true;
				case LayoutPosition.Left:
					if(second == LayoutPosition.Right || third == LayoutPosition.Right ||
						second == LayoutPosition.Remove || third == LayoutPosition.Remove)
					{
						return false;
					}
					r= new RectangleF[3];
					// Mirror of the Right case: r[0] is the left half, r[1] bottom-right and r[2]
					// top-right.
					r[0]= new Rectangle(0, 0, this.Width/2, this.Height-1);
					r[1]= new Rectangle(this.Width/2, this.Height/2, this.Width/2-1, this.Height/2-1);
					r[2]= new Rectangle(this.Width/2, 0, this.Width/2-1, this.Height/2);
					letras[0]= "1";
					if(second==LayoutPosition.Down )
					{
						letras[1]= "2";
						letras[2]= "3";
					}
					else
					{
						letras[2]= "2";
						letras[1]= "3";
					}
					return true;
				case LayoutPosition.Down:
					if(second == LayoutPosition.Up || third==LayoutPosition.Up||
						second == LayoutPosition.Remove || third == LayoutPosition.Remove)
					{
						return false;
					}
					r= new RectangleF[3];
					// first takes the bottom half; r[1] is top-right and r[2] top-left, so second
					// goes right when its position is Right.
					r[0]= new Rectangle(0, this.Height/2, this.Width-1, this.Height/2-1);
					r[1]= new Rectangle(this.Width/2, 0, this.Width/2-1, this.Height/2);
					r[2]= new Rectangle(0, 0, this.Width/2, this.Height/2);
					letras[0]= "1"; 
					if(second==LayoutPosition.Right)
					{
						letras[1]= "2";
						letras[2]= "3";
					}
					else
					{
						letras[2]= "2";
						letras[1]= "3";
					}
					return true;
				case LayoutPosition.Up:
					if(second == LayoutPosition.Down || third == LayoutPosition.Down||
						second == LayoutPosition.Remove || third == LayoutPosition.Remove)
					{
						return false;
					}
					r= new RectangleF[3];
					// first takes the top half; r[1] is bottom-right and r[2] bottom-left.
					r[0]= new Rectangle(0, 0, this.Width-1, this.Height/2);
					r[1]= new Rectangle(this.Width/2, this.Height/2, this.Width/2-1, this.Height/2-1);
					r[2]= new Rectangle(0, this.Height/2, this.Width/2, this.Height/2-1);
					letras[0]= "1";
					if(second==LayoutPosition.Right)
					{
						letras[1]= "2";
						letras[2]= "3";
					}
					else
					{
						letras[2]= "2";
						letras[1]= "3";
					}

					return true;
				// Any value not handled above makes this ordering fail, so Paint moves on to the
				// next one.
				default:
					return false;
			}
		}
		/// <summary>
		/// The rectangles come from the current Width and Height, so a resize needs a full repaint.
		/// </summary>
		private void PivotPreview_Resize(object sender, System.EventArgs e)
		{
			this.Invalidate();
		}
	}
}
