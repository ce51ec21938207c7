/*
 * Runs operations on a PivotTable's grids from a Control, so callers on other threads can pass
 * them to DoInvoke and have them run on the UI thread. It refreshes the table, enables redraw on
 * its grids, clears headers and inserts rows or columns into the content. Row and column inserts
 * honour the axis ranking.
 */
#region

using System;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

#endregion

namespace Ixnetra.News.UI.Controls
{
	public class Invoker : Control
	{
		public PivotTable Table;
		/// <summary> 
		/// Variable del diseñador requerida.
		/// </summary>
		private System.ComponentModel.Container components = null;


		public Invoker()
		{
			//
			// Requerido para admitir el Diseñador de Windows Forms
			//
			InitializeComponent();
		}


		/// <summary> 
		/// Limpiar los recursos que se estén utilizando.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}


		/// <summary>
		/// SilentWait is reset in finally, so it returns to false even when Refresh throws.
		/// </summary>
		public void RefreshTable()
		{
			Table.SilentWait = true;
			try
			{
				Table.Refresh();             
			}
			catch
			{
				throw;
			}
			finally
			{
				Table.SilentWait = false;
			}
		}

		#region Invoke metods

		public void RefreshTableWaitingForPaint()
		{
			Table.Refresh(true);
		}

		public void EnableContentRedraw()
		{
			Table.gridContent.Redraw = true;
		}

		public void EnableHeadersRedraw()
		{
			EnableRowHeadersRedraw();
			EnableColHeadersRedraw();
		}

		public void EnableRowHeadersRedraw()
		{
			Table.gridRowHeaders.Redraw = true;
		}

		public void EnableColHeadersRedraw()
		{
			Table.gridColumnHeaders.Redraw = true;
		}

		public void RecalculateScrollbar()
		{
      Table.gridContent.RecalculateScrollBar();
		}

		public void ClearRowHeaders()
		{
			Table.gridRowHeaders.Clear();
		}

		public void ClearColHeaders()
		{
			Table.gridColumnHeaders.Clear();
		}

		/// <summary>
		/// createData is true when the row axis is ranked. Positions are handled last to first, and
		/// on a ranked axis any position at or beyond Ranking is skipped. Example: with Ranking 10,
		/// position 12 is ignored. After each insert, the header cells at that row are dropped if
		/// the row exists.
		/// </summary>
		public void AddRowsToContent(int[] Positions)
		{
			Boolean newRow = true;
			Boolean createData = Table.RowAxe.IsRanked == newRow;
			for (Int32 i = Positions.Length - 1; i >= 0; i--)
			{
				if (!Table.RowAxe.IsRanked || Positions[i] < Table.RowAxe.Ranking)
				{
					this.Table.gridContent.InsertRow(Positions[i], createData);
					if (Table.gridRowHeaders.m_RowsInfo.Count > Positions[i])
					{
						Table.gridRowHeaders.m_Cells.DropRow(Positions[i]);
					}
				}

			}
		}

		/// <summary>
		/// Mirrors AddRowsToContent for columns, but walks the positions first to last.
		/// </summary>
		public void AddColsToContent(int[] Positions)
		{
			Boolean newCol = true;
			Boolean createData = Table.ColumnAxe.IsRanked == newCol;
			for (int i = 0; i < Positions.Length; i++)
			{
				if ((!Table.ColumnAxe.IsRanked) || (Positions[i] < Table.ColumnAxe.Ranking))
				{
					Table.gridContent.InsertCol(Positions[i], createData);
					// The check reads the column headers' column info before dropping from the column
					// headers.
					if (Table.gridColumnHeaders.m_ColsInfo.Count > Positions[i])
					{
						Table.gridColumnHeaders.m_Cells.DropCol(Positions[i]);
					}
				}
			}

		} 


		public void DoInvoke(Delegate d)
		{
			this.DoInvoke(d, null);
		}

		/// <summary>
		/// When called from another thread, Control.Invoke runs d on the UI thread. Otherwise d's
		/// MethodInfo is invoked with this Invoker as the target, so d should wrap one of this
		/// class's instance methods.
		/// </summary>
		public void DoInvoke(Delegate d, Object[] args)
		{
			if (this.InvokeRequired)
			{
				this.Invoke(d, args);
			}
			else
			{
				d.Method.Invoke(this, args);
			}
		}
		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Método necesario para admitir el Diseñador. No se puede modificar
		/// el contenido del método con el editor de código.
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}

		#endregion
	}
}
