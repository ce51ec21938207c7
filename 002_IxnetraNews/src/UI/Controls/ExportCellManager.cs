using Ixnetra.News.ExceptionsManager;
using System;
using System.IO;
using System.Collections;



namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// This is a strong-typed storing manager.
	/// Ohter storage implementations could use a weak-typed array of objects instead of a <c>CellToExport</c> array.
	/// </summary>
	public class ExportCellManager
	{
		// These are the posible states for the FileInfo object.
		enum modeEnum { Closed, Write, Read };

		modeEnum _mode;

		/// <summary>
		/// One temporary file per instance, reused across write and read passes until Reset deletes
		/// it.
		/// </summary>
		private string tempFile = System.IO.Path.GetTempFileName();

		/// <summary>
		/// Per row this keeps only the header cells, in order; data cells live in the file as one
		/// tab-separated line per row.
		/// </summary>
		private ArrayList allRows;

		private ArrayList ColHeaderRows = new ArrayList();
		//Creo una fila para mantener el número de fila actual que estoy manejando
		private int curRow = 0;
		private StreamWriter cellWriter;
		private StreamReader cellReader;
		private FileInfo f;
		private string[] linea;

		public int totalRows 
		{
			get
			{
				return allRows.Count;
			}
		}

		public ExportCellManager()
		{
			_mode = modeEnum.Closed;
		}

		/// <summary>
		/// Switching into write mode appends to the file when rows are kept, or recreates it, and restarts the row counter. Header cells
		/// must come before any data cell in a row or this throws.
		/// </summary>
		public void AddRow(ArrayList cellArray)
		{
			if(_mode != modeEnum.Write)
			{
				Close();
				OpenForWrite();
			}
			//Creo un nuevo arrayList para evitar modificar el array enviado como parámetro por referencia.
			ArrayList cloneArray = new ArrayList();
			bool header = false;
			bool content = false;

			// A null row still writes an empty line so file lines stay aligned with allRows.
			if(cellArray == null)
				allRows.Add(null);
			else
			{
				foreach(CellToExport cellToExport in cellArray)
				{
					if(cellToExport == null) 
						cloneArray.Add(null);
					else if(cellToExport.IsHeader)
					{
						header = true;
						if(header)			
						{
							if(content)
								throw new Exception("Cannot write header data after content");
						}
						cloneArray.Add(cellToExport);
					}
					else
					{
						content = true;

						// Each data value is followed by a tab, including the last one in the row.
						cellWriter.Write(cellToExport.Value + "\t");
					}
				}	
				allRows.Add(cloneArray);
			}
			cellWriter.Write('\n');
			curRow++;
		}

		/// <summary>
		/// Reads are sequential: a later row skips lines forward, an earlier row reopens the file
		/// from the start. Rebuilt data cells are always marked numeric, data, non-header, with the
		/// value kept as a string.
		/// </summary>
		public ArrayList GetRow(int n)
		{
			if(n<0 || n>allRows.Count)
				throw new Exception("Index was out of range");

			ArrayList cloneArray = new ArrayList();
			//Si no estoy en modo lectura, debo cerrar y abrir para leer.
			if(_mode != modeEnum.Read)
			{
				Close();
				OpenForRead();
			}
			if(n<curRow)
			{
				//Leo desde el principio. Cierro y vuelvo a abrir.
				Close();
				OpenForRead();
			}
			//Si estoy al final, continúo leyendo la posición actual.
			if(n>curRow)
			{
				while(n>curRow)
				{
					cellReader.ReadLine();
					curRow++;
				}
			}
			linea=cellReader.ReadLine().Split('\t');
			//hasta aquí tengo la línea que está grabada en el archivo sin las celdas de encabezado.
			if(allRows[n] != null)
				cloneArray = (ArrayList) ((ArrayList) allRows[n]).Clone();
			CellToExport cell;
			for(int i=0; i<linea.Length-1; i++)
			{
				cell = new CellToExport();
				cell.IsNumeric=true;
				cell.IsDataCell=true;
				cell.IsHeader=false;
				cell.Value=linea[i];

				cloneArray.Add(cell);
			}
			curRow++;
			return cloneArray;
		}

		public void Close()
		{
			switch (_mode) {
				case modeEnum.Closed:
					return;
				case modeEnum.Write:
					cellWriter.Close();
					_mode = modeEnum.Closed;
					break;
				case modeEnum.Read:
					cellReader.Close();
					_mode = modeEnum.Closed;
					break;
			}
		}

		private void OpenForWrite()
		{
			if (allRows == null)
				allRows = new ArrayList();

			_mode = modeEnum.Write;
			f = new FileInfo(tempFile);
			// AutoFlush makes each write reach the file at once, so a later read pass sees every
			// row.
			cellWriter = allRows.Count > 0 ? f.AppendText() : f.CreateText();
			//curRow se inicializada en cero para que el primer registro a agregar sea la fila 1
			curRow = 0;
			// auto flushing to prevent information lost on concurrent read/writes
			cellWriter.AutoFlush = true;
		}

		private void OpenForRead()
		{
			if (allRows == null)
				allRows = new ArrayList();

			_mode = modeEnum.Read;
			f = new FileInfo(tempFile);
			cellReader = f.OpenText();
			//curRow se inicializada en cero para leer desde la primera fila
			curRow = 0;
		}

		/// <summary>
		/// Drops all rows and deletes the file; a failed delete is ignored and the file is
		/// recreated by the next write pass.
		/// </summary>
		public void Reset()
		{
			Close();
			allRows = null;
			//Esta variable es para llevar control del número o índice de fila
			curRow = 0;
			if (f != null && f.Exists)
				try
				{
					f.Delete();
				}
				catch
				{
					//In case the delete fails, the next time this file will be reused
				}
		}
	}
}
