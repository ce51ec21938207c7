// created on 21/07/2004 at 10:38
namespace Ixnetra.News.UI.Controls
{
	using System;
	using System.Runtime.Remoting;
	using System.Threading;
	
	
	
	/// <summary>
	/// Querys launcher to execute parallel the differents PivotTable querys
	/// </summary>
	public class PivotTableRunningQueries
	{
		#region Consts
		protected const int A_COLUMNS	=0;
		protected const int A_ROWS		=1;
		#endregion
		#region Attributes
		public int ConsultaId;
		public PivotTable Content;
		public System.Drawing.Rectangle r;
		public int RefreshId;
		public int RebuildId;
		#endregion
		
		public PivotTableRunningQueries(PivotTable table,int consultaId,int refreshId,int rebuildId)
		{
			Content=table;
			ConsultaId=consultaId;
			RefreshId=refreshId;
			RebuildId=rebuildId;
		}
		/// <summary>
		/// The state and timestamp arguments are ignored, so this overload only adapts the method
		/// to a callback signature.
		/// </summary>
		public void FillTableContent(object stateInfo,DateTime d)
		{
			FillTableContent();
		}

		public void FillTableContent()
		{
// A retry after a credential failure jumps back here and restarts the whole header load, clearing
// the grid again.
RETRY:
			try
			{
				int totalRows;
				int totalCols;
				System.Drawing.Rectangle drawedHeaderSize=new System.Drawing.Rectangle(0,0,0,0);
				System.Drawing.Rectangle rHeader;
				PartialTuples rowTuplesManager=null;
				PartialTuples colTuplesManager=null;
				long rect=0;
				int completedRows=0;
				System.Drawing.Size headerPageSize;

				lock(Content)
				{
					// A newer rebuild has started since this loader was created, so the page loads
					// it would do are already stale and the method exits without touching the
					// grid.
					if(RebuildId!=Content.RebuildId)
						return;
					Content.gridContent.Clear();
					if(Content.PivotAxes[A_ROWS].TuplesManager is PartialTuples)
						rowTuplesManager=(PartialTuples)Content.PivotAxes[A_ROWS].TuplesManager;
					if(Content.PivotAxes[A_COLUMNS].TuplesManager is PartialTuples)
						colTuplesManager=(PartialTuples)Content.PivotAxes[A_COLUMNS].TuplesManager;
					// Total cell count used as the progress denominator, for example 40 rows by 30
					// columns gives 1200. Stays 0 when either axis is empty, and the progress
					// update below is skipped in that case.
					rect=Content.PivotAxes[A_ROWS].FormalTuplesManager.GetTupleCount()*Content.PivotAxes[A_COLUMNS].FormalTuplesManager.GetTupleCount();
					headerPageSize=new System.Drawing.Size(Ixnetra.News.UI.Constants.PIVOT_TABLE_COLUMNS_PER_PAGE_HEADERS,Ixnetra.News.UI.Constants.PIVOT_TABLE_ROWS_PER_PAGE_HEADERS);
					// When the axis has fewer columns than a header page, the page width shrinks
					// to the column count and the height scales by the same ratio. For example, a
					// page of 50 by 100 with 20 columns becomes 20 by 40.
					if(headerPageSize.Width>Content.PivotAxes[A_COLUMNS].FormalTuplesManager.GetTupleCount()
						&& Content.PivotAxes[A_COLUMNS].FormalTuplesManager.GetTupleCount()>0)
					{
						int ttupleCount=Content.PivotAxes[A_COLUMNS].FormalTuplesManager.GetTupleCount();
						double resizeRatio=((double)Math.Min(headerPageSize.Width,ttupleCount))/((double)ttupleCount);
						headerPageSize=new System.Drawing.Size(Content.PivotAxes[A_COLUMNS].FormalTuplesManager.GetTupleCount(),(int)(headerPageSize.Height*resizeRatio));
					}
					
					// The same shrink is applied for rows, using the width that may already have
					// been reduced above.
					if(headerPageSize.Height>Content.PivotAxes[A_ROWS].FormalTuplesManager.GetTupleCount()
						&& Content.PivotAxes[A_ROWS].FormalTuplesManager.GetTupleCount()>0)
					{
						int ttupleCount=Content.PivotAxes[A_ROWS].FormalTuplesManager.GetTupleCount();
						double resizeRatio=((double)Math.Min(headerPageSize.Height,ttupleCount))/((double)ttupleCount);
						headerPageSize=new System.Drawing.Size((int)(headerPageSize.Width*resizeRatio),Content.PivotAxes[A_ROWS].FormalTuplesManager.GetTupleCount());
					}
					GetTotalRows(out totalRows,out totalCols);
				}
				// Each pass requests a page starting at the current corner. The rectangle actually
				// filled decides how far both the column cursor and the row cursor move, so a page
				// that returns nothing new would repeat forever.
				while(completedRows<totalRows)
				{
					int tmpRightColumn=0;
					if(totalRows==0) //Si los tamaños son 0 no hay nada que hacer
						break;
					if(totalCols==0) //idem
						break;
					for(;tmpRightColumn<totalCols;)
					{
						rHeader=new System.Drawing.Rectangle(tmpRightColumn,completedRows,headerPageSize.Width,headerPageSize.Height);
						//En las primeras chequeo si hay huecos
						drawedHeaderSize=GetHeaderPage(rHeader,RebuildId);
						
						int drawedRightColumn=drawedHeaderSize.Right;
						int drawedBottomRow=drawedHeaderSize.Bottom;
						
						// Loaded cells are counted as the whole area up to the filled corner, so
						// progress is cumulative from the origin rather than per page.
						int tpositionsCount=drawedHeaderSize.Right*drawedHeaderSize.Bottom;
						
						//Ej.: si hay un hueco de 25 filas y 75 columnas, las posiciones que faltan cargar son 1875
						
						Content.gridContent.Redraw=false;
						
						lock(Content)
						{
							if(RebuildId!=Content.RebuildId)
								return;
							// The totals are read again under the lock because the axes may have
							// grown while the page was loading.
							GetTotalRows(out totalRows,out totalCols);
							
							if(rect>0)
								Content.Progress=(float)((ulong)tpositionsCount*100/(ulong)rect);
							//-- Mandamos los headers de las columnas
							SendHeadersToTuplesManager(colTuplesManager,drawedHeaderSize.Right,A_COLUMNS);
						}
						// Redraw was turned off on this thread, and this call runs on the UI
						// thread to turn it back on.
						Content.Invoker.DoInvoke(new System.Windows.Forms.MethodInvoker(Content.Invoker.EnableContentRedraw));
						
						tmpRightColumn=drawedHeaderSize.Right;
	
						//-- Mandamos los headers de las filas
						Content.gridContent.Redraw=false;
						
						lock(Content)
						{
							if(RebuildId!=Content.RebuildId)
								return;
							SendHeadersToTuplesManager(rowTuplesManager,drawedHeaderSize.Bottom,A_ROWS);
						}
						Content.Invoker.DoInvoke(new System.Windows.Forms.MethodInvoker(Content.Invoker.EnableContentRedraw));
						
						completedRows=drawedHeaderSize.Bottom;
						
					}
				}
				// Set only when the loop ends normally. A stale rebuild returns early and leaves
				// progress unchanged.
				Content.Progress=(float)100;
			}
			catch(Ixnetra.News.Entities.CredentialException ce)
			{
				if(ErrorBox.Show(ce,true)==System.Windows.Forms.DialogResult.Retry)
					goto RETRY;
			}
			catch(ThreadCancelException)
			{
			}
			catch(System.Threading.ThreadAbortException){}
			catch(System.Exception e)
			{
				ErrorBox.Show(e);
			}
		}

		private void SendHeadersToTuplesManager(PartialTuples pt,int to,int Axis)
		{
			if(pt!=null)
			{
				try
				{
					Ixnetra.UI.Controls.Grid.GridContent gc=Axis==A_COLUMNS?Content.gridColumnHeaders:Content.gridRowHeaders;
					gc.Redraw=false;
					
					// The existing headers are cleared only when tuples have already arrived, so
					// the grid is not cleared while it is still empty.
					if(pt.GetTuplesReceivedCount()>0)
					{
						if(Axis==A_COLUMNS)
							Content.Invoker.DoInvoke(new System.Windows.Forms.MethodInvoker(Content.Invoker.ClearColHeaders));
						else
							Content.Invoker.DoInvoke(new System.Windows.Forms.MethodInvoker(Content.Invoker.ClearRowHeaders));
					}
					pt.PositionsComplete(to);
				}
				catch
				{
					throw;
				}
				finally
				{
					// Header redraw is always turned back on, even when PositionsComplete throws.
					if(Axis==A_COLUMNS)
						Content.Invoker.DoInvoke(new System.Windows.Forms.MethodInvoker(Content.Invoker.EnableColHeadersRedraw));
					else
						Content.Invoker.DoInvoke(new System.Windows.Forms.MethodInvoker(Content.Invoker.EnableRowHeadersRedraw));
				}
			}
		}

		/// <summary>
		/// Chequea y completa los TuplesFaltantes
		/// Los agrega como Missing
		/// </summary>
		/// <param name="pt"></param>
		private void CheckMissings(PartialTuples pt)
		{
			if(pt!=null)
			{
				// Number of formal positions not yet present in the received tuples. Missing
				// positions are filled only for a sorted axis that shows both missing and zero
				// rows.
				int maxPositions=pt.Axe.FormalTuplesManager.GetTupleCount()-pt.GetTupleCount(true);
				if(pt.Axe.SortTuple!=null && !pt.Axe.HideMissing && !pt.Axe.HideZero && maxPositions>0)
				{
					System.Collections.ArrayList missings=GetMissings(pt.GetTupleCount(true),maxPositions,pt);
					pt.CompleteMissingPositions(missings);
				}
			}
		}

		private System.Drawing.Rectangle GetHeaderPage(int x,int y,int width,int height,int RebuildId)
		{
			return GetHeaderPage(new System.Drawing.Rectangle(x,y,width,height),RebuildId);
		}
		private System.Drawing.Rectangle GetHeaderPage(System.Drawing.Rectangle r,int RebuildId)
		{
			System.Drawing.Rectangle res=Content.FillTableHeaders(r,RebuildId);
			return res;
		}

		/// <summary>
		/// Obtiene una lista de índices faltantes según el los índices de la tabla
		/// </summary>
		private System.Collections.ArrayList GetMissings(int from,int len,PartialTuples pt)
		{
			System.Collections.ArrayList missings=new System.Collections.ArrayList();
			// Scans the range from from to from plus len minus one and keeps each index the tuples
			// do not contain. An empty list means there are no gaps.
			for(int i=from;i<from+len;i++)
			{
				if(!pt.Contains(i))
					missings.Add(i);
			}
			return missings;
		}

		/// <summary>
		/// Controla y verifica si la ordenación de los ejes de las tablas finalizó
		/// Si las tuplas lleno el propio sorter se ocupa de notificar de que finalizó la
		/// ordenación
		/// Esto es similar al método del SortInfo, nada más que este método hay
		/// que llamarlo antes de empezar a dibujar la tabla, es decir, antes de comenzar con la coloración
		/// de las celdas pues en caso de que las tuplas estén llenas y el ordenamiento haya finalizado
		/// pero aún no se llamó al método de CheckCompletedRow, el worker nunca sabrá que
		/// finalizó la ordenación de los ejes de la tabla y por ende no podrá copiar los datos al
		/// buffer intercambiable y pintar la tabla
		/// </summary>
		private void CheckIfSortRowCompleted()
		{
			int []tuplesManagerAxesToProcess= new int[]{A_COLUMNS,A_ROWS};
			for(int i=0;i<tuplesManagerAxesToProcess.Length;i++)
			{
				int tuplesManagerAxeToProcess=tuplesManagerAxesToProcess[i];
				// Marks an axis as complete up to its full tuple count only when its partial
				// tuples have finished sorting.
				if(Content.PivotAxes[tuplesManagerAxeToProcess].TuplesManager is PartialTuples
						&&((PartialTuples)(Content.PivotAxes[tuplesManagerAxeToProcess].TuplesManager)).IsSortValuesCompleted)
					((PartialTuples)(Content.PivotAxes[tuplesManagerAxeToProcess].TuplesManager)).PositionsComplete(Content.PivotAxes[tuplesManagerAxeToProcess].TuplesManager.GetTupleCount());
			}	
		}

		private void GetTotalRows(out int totalRows,out int totalCols)
		{
			totalRows=Content.PivotAxes[A_ROWS].FormalTuplesManager.GetTupleCount();
			totalCols=Content.PivotAxes[A_COLUMNS].FormalTuplesManager.GetTupleCount();
		}
	}

	public class PivotTableRunningQuery
	{
		#region Attributes
		public int ConsultaId;
		public PivotTable Content;
		public System.Drawing.Rectangle r;
		public int RefreshId;
		#endregion
		
		public PivotTableRunningQuery(PivotTable table,System.Drawing.Rectangle rect,int consultaId,int refreshId)
		{
			Content=table;
			r=rect;
			ConsultaId=consultaId;
			RefreshId=refreshId;
		}

		public void FillTableContent()
		{
RETRY:
			try
			{
				System.Drawing.Rectangle poscion=Content.FillTableContent(this.r,this.RefreshId,this.ConsultaId);
				// The result is recorded only if no refresh has replaced this query and the
				// returned area is not empty.
				if(RefreshId==Content.RefreshId && poscion.Width>0 && poscion.Height>0)
					Content.DataRectanglesAdd(poscion);
			}
			catch(Ixnetra.News.Entities.CredentialException ce)
			{
				if(ErrorBox.Show(ce,true)==System.Windows.Forms.DialogResult.Retry)
					goto RETRY;
				else
					throw;
			}
			catch(System.Exception e)
			{
				ErrorBox.Show(e);
			}
			finally
			{
				// Redraw is turned back on in every case, whether the call succeeded, failed or
				// was retried.
				Content.Invoker.DoInvoke(new System.Windows.Forms.MethodInvoker(Content.Invoker.EnableContentRedraw));
			}
		}
	}
}
