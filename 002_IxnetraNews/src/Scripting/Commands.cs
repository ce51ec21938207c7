namespace Ixnetra.News.Scripting
{
	using System;
	using System.IO;
	using System.Windows.Forms;
	using System.Drawing;

	using Ixnetra.Remoter;

	using Ixnetra.News;
	using Ixnetra.News.Entities;
	using Ixnetra.News.Resources;
	using Ixnetra.News.Windows;
	using Ixnetra.News.Windows.Forms;
	using Ixnetra.News.Client;
	using Ixnetra.News.UI.Controls;
	using Ixnetra.News.Olap.Helper;

	using Ixnetra.Remoter.Interception;

	/// <summary>
	/// Provee un juego completo de comandos del shell para la aplicación.
	/// </summary>
	public class Commands
	{
		private Host _host;
		private Parser Parser{ get { return this._host.Console.Parser; } }

		/// <summary>
		/// Construye una instancia de commandos asociada a un host determinado.
		/// </summary>
		/// <param name="host">El host en el que se ejecutarán los comandos.</param>
		public Commands(Host host)
		{
			this._host = host;
		}

		/// <summary>
		/// Comando que modifica el tamaño de página para las cabeceras.
		/// Si no se desea hacer uso de paginado vertical u horizontal debe establecerse un valor de 999.
		/// Los valores máximos no pueden superar a 999.
		/// </summary>
		/// <param name="rows">Filas máximas para el paginado vertical de las cabeceras.</param>
		/// <param name="cols">Columnas máximas para el paginado horizontal de las cabeceras.</param>
		public void PageSizeHeaders(int rows, int cols)
		{
			this._host.Application.cmdPivot.SetPageSizeHeaders(rows, cols);
		}

		/// <summary>
		/// Comando que modifica el tamaño de página para el contenido de la tabla.
		/// Si no se desea hacer uso de paginado vertical u horizontal debe establecerse un valor de 999.
		/// Los valores máximos no pueden superar a 999.
		/// </summary>
		/// <param name="rows">Filas máximas para el paginado vertical del contenido.</param>
		/// <param name="cols">Columnas máximas para el paginado horizontal del contenido.</param>
		public void PageSizeContent(int rows, int cols)
		{
			this._host.Application.cmdPivot.SetPageSizeContent(rows, cols);
		}

		/// <summary>
		/// Comando que modifica el tamaño de página.
		/// Si no se desea hacer uso de paginado vertical u horizontal debe establecerse un valor de 999.
		/// Los valores máximos no pueden superar a 999.
		/// </summary>
		/// <param name="headersRows">Filas máximas para el paginado vertical de las cabeceras.</param>
		/// <param name="headersCols">Columnas máximas para el paginado horizontal de las cabeceras.</param>
		/// <param name="contentRows">Filas máximas para el paginado vertical del contenido.</param>
		/// <param name="contentCols">Columnas máximas para el paginado horizontal del contenido.</param>
		public void PageSize(int headersRows, int headersCols, int contentRows, int contentCols)
		{
			// Content is resized before the headers. Each call passes its values straight through,
			// and any 999 or range rule is applied by cmdPivot.
			this.PageSizeContent(contentRows, contentCols);
			this.PageSizeHeaders(headersRows, headersCols);
		}

		/// <summary>
		/// Comando que obliga a una determinada parte de la aplicación a hacerse visible.
		/// </summary>
		/// <param name="Element">
		/// Indica qué parte de la aplicación quiere hacerse visible. Las opciones disponibles son:
		/// <list type="number">
		/// <item>Panels: muestra los paneles de control.</item>
		/// <item>Home: muestra la pantalla de inicio de la aplicación.</item>
		/// <item>Chart: muestra el gráfico.</item>
		/// <item>Table: muestra la tabla.</item>
		/// </list>
		/// </param>
		public void Show(string Element)
		{
			// Element names are matched case-insensitively. "home" starts a new document instead
			// of switching panels.
			switch(Element.ToLower())
			{
				case "panels":
				case "panel":
					this._host.Application.cmdView.ShowPanels();
					break;

				case "home":
					this.New();
					break;

				case "chart":
					this._host.Application.cmdPivot.ShowChart();
					break;

				case "table":
					this._host.Application.cmdPivot.ShowTable();
					break;

				case "drillthrough":
					this._host.Application.cmdView.ShowDrillThrough();
					break;

				default:
					throw new ExecuteExceptionInvalidParameter(this.Parser, "element", Element);
			}
		}

		/// <summary>
		/// Comando que obliga a una determinada parte de la aplicación a ocultarse.
		/// </summary>
		/// <param name="Element">
		/// Indica qué parte de la aplicación quiere ocultarse. Las opciones disponibles son:
		/// <list type="number">
		/// <item>Panels: oculta los paneles de datos.</item>
		/// <item>Chart: oculta el gráfico.</item>
		/// <item>Table: oculta la tabla.</item>
		/// </list>
		/// </param>
		public void Hide(string Element)
		{
			switch(Element.ToLower())
			{
				case "panels":
				case "panel":
					this._host.Application.cmdView.MinimizePanels();
					break;

				case "chart":
					this._host.Application.cmdPivot.HideChart();
					break;

				case "table":
					this._host.Application.cmdPivot.HideTable();
					break;

				case "drillthrough":
					this._host.Application.cmdView.HideDrillThrough();
					break;

				default:
					throw new ExecuteExceptionInvalidParameter(this.Parser, "element", Element);
			}
		}

		/// <summary>
		/// Comando que permite establecer los datos de usuario para la conexión a un host determinado.
		/// </summary>
		/// <param name="Element">
		///		<list type="number">
		///			<item>Proxy</item>
		///			<item>Server</item>
		///			<item>Nombre del cubo con el formato: [Nombre del servidor OLAP].[Nombre de la BBDD].[Nombre del catálogo (si lo hay)].[Nombre del cubo]</item>
		///		</list>
		/// </param>
		/// <param name="user">Nombre del usuario.</param>
		/// <param name="password">Clave del usuario.</param>
		public void User(string Element, string user, string password)
		{
			// "proxy" and "server" store web credentials under the keys "PROXY" and "WWW". Any
			// other element is treated as a cube reference and must validate before its
			// credentials are saved.
			if(Element.ToLower() == "proxy" || Element.ToLower() == "server")
			{
				string Final;

				if(Element.ToLower() == "proxy")
					Final = "PROXY";
				else
					Final = "WWW";

				WebCredentials credentials = new WebCredentials(Final);
				credentials.username = user;
				credentials.password = password;
				ClientProxy.SetCredentials(credentials);

			}
			else
			{
				OlapCube cube;
				this._host.Application.cmdPivot.ValidateOlapCubeReference(Element, out cube);
				Remoter.Rules.Call("UserCredentials.SaveCredential", cube, user, password);
			}
		}

		/// <summary>
		/// Comando que habilita parte de la aplicación.
		/// </summary>
		/// <param name="Element">
		/// Indica el elemento que quiere habilitarse. Las opciones disponibles son:
		/// <list type="number">
		/// <item>BackForward: activa las opciones de moverse por la historia de vistas.</item>
		/// <item>Menu: activa el menú asociado al panel de navegación.</item>
		/// </list>
		/// </param>
		public void Enable(string Element)
		{
			RestrictionsEnum restrictions = this.Parser.ParseRestrictionsEnum("Element", Element);
			this._host.Application.cmdView.Enable(restrictions);
		}

		/// <summary>
		/// Comando que deshabilita parte de la aplicación.
		/// </summary>
		/// <param name="Element">
		/// Indica el elemento que quiere deshabilitarse. Las opciones disponibles son:
		/// <list type="number">
		/// <item>BackForward: desactiva las opciones de moverse por la historia de vistas.</item>
		/// <item>Menu: desactiva el menú asociado al panel de navegación.</item>
		/// </list>
		/// </param>
		public void Disable(string Element)
		{
			RestrictionsEnum restrictions = this.Parser.ParseRestrictionsEnum("Element", Element);
			this._host.Application.cmdView.Disable(restrictions);
		}

		/// <summary>
		/// Comando que ejecuta la apertura de DrillThrough en una celda determinada de la tabla.
		/// </summary>
		/// <param name="Row">Fila de la tabla en que se desea abrir el DrillThrough.</param>
		/// <param name="Column">Columna de la tabla en que se desea abrir el DrillThrough.</param>
		public void DrillThrough(int Row, int Column)
		{
			// Script coordinates are 1-based and are converted to 0-based for the pivot.
			this._host.Application.cmdPivot.DrillThrough(Row - 1, Column - 1);
		}

		/// <summary>
		/// Comando que limpia la pantalla de comandos.
		/// </summary>
		public void Clear()
		{
			this._host.Console.Clear();
		}

		/// <summary>
		/// Comando que realiza la acción de crear una nueva cosa.
		/// </summary>
		public void New()
		{
			New(null);
		}

		/// <summary>
		/// Comando que realiza la acción de crear una nueva cosa.
		/// </summary>
		public void New(string MessageBoxAnswer)
		{
			// The answer is queued before the file action so any confirmation dialog it raises is
			// answered automatically. The queue is cleared afterwards so a leftover answer cannot
			// reach later dialogs. If the action throws, the clear is skipped and the answer stays
			// queued.
			DialogResult userAnswer = this.GetDialogResultFromParameter(MessageBoxAnswer);
			nMessageBox.AddToAnswerQueue(userAnswer);

			this._host.Application.cmdFile.New();

			nMessageBox.ClearAnswersQueue();
		}

		/// <summary>
		/// Comando que guarda lo actualmente abierto en NEWs.
		/// </summary>
		public void Save()
		{
			this._host.Application.cmdFile.Save(false);
		}

		/// <summary>
		/// Comando que guarda lo actualmente abierto en NEWs. Se guarda con el último nombre que debe ser solicitado al usuario.
		/// </summary>
		public void SaveAs()
		{
			this.SaveAs(null, null);
		}

		/// <summary>
		/// Comando que guarda lo actualmente abierto en NEWs.
		/// </summary>
		/// <param name="Filename">Nombre del archivo en que se desea guardar.</param>
		public void SaveAs(string Filename)
		{
			this.SaveAs(Filename, null);
		}

		/// <summary>
		/// Comando que guarda lo actualmente abierto en NEWs.
		/// </summary>
		/// <param name="Filename">Nombre del archivo en que se desea guardar.</param>
		/// <param name="MessageBoxAnswer">Respuesta que se desea dar a los diálogos que vayan saliendo por el camino.</param>
		public void SaveAs(string Filename, string MessageBoxAnswer)
		{
			DialogResult userAnswer = this.GetDialogResultFromParameter(MessageBoxAnswer);
			nMessageBox.AddToAnswerQueue(userAnswer);

			this._host.Application.cmdFile.SaveAs(Filename);

			nMessageBox.ClearAnswersQueue();
		}

		/// <summary>
		/// Comando que abre un archivo de NEWs.
		/// </summary>
		public void Open()
		{
			this.Open(null, null);
		}

		/// <summary>
		/// Comando que abre un archivo de NEWs.
		/// </summary>
		/// <param name="Filename">Nombre del archivo en que se desea abrir.</param>
		public void Open(string Filename)
		{
			this.Open(Filename, null);
		}

		/// <summary>
		/// Comando que abre un archivo de NEWs.
		/// </summary>
		/// <param name="Filename">Nombre del archivo en que se desea abrir.</param>
		/// <param name="MessageBoxAnswer">Respuesta que se desea dar a los diálogos que vayan saliendo por el camino.</param>
		public void Open(string Filename, string MessageBoxAnswer)
		{
			DialogResult userAnswer = this.GetDialogResultFromParameter(MessageBoxAnswer);
			nMessageBox.AddToAnswerQueue(userAnswer);

			this._host.Application.cmdFile.Open(Filename);

			nMessageBox.ClearAnswersQueue();
		}

		/// <summary>
		/// Comando que elimina un archivo NEWs dentro del repositorio.
		/// </summary>
		/// <param name="Filename">Nombre del archivo que se desea eliminar.</param>
		public void Delete(string Filename)
		{
			this._host.Application.cmdFile.Delete(Filename);
		}

		/// <summary>
		/// Comando que elimina un archivo.
		/// </summary>
		/// <param name="Filename">Path completo al archivo que se desea eliminar.</param>
		public void DeleteFile(string Filename)
		{
			this._host.Application.cmdFile.DeleteFile(Filename);
		}

		/// <summary>
		/// Comando que agrega una dimensión en el eje indicado.
		/// </summary>
		/// <param name="Axe">Eje en que se desea añadir.</param>
		/// <param name="Dimension">La dimensión que se desea añadir.</param>
		public void Add(string Axe, string Dimension)
		{
			Axe = Axe.ToLower();

			// Only "rows" and "columns" are accepted, and the default ROWS value assigned below is
			// always overwritten.
			if(Axe != "rows" && Axe != "columns")
				throw new ExecuteExceptionInvalidParameter(this.Parser, "axe", Axe);

			FillDirection target = FillDirection.ROWS;

			if(Axe == "rows")
				target = FillDirection.ROWS;
			else
				target = FillDirection.COLUMNS;

			this._host.Application.cmdPivot.Add(Dimension, target);
		}

		/// <summary>
		/// Comando que activa o desactiva el modo "Silencioso".
		/// </summary>
		/// <param name="onOff">
		/// Establece el nuevo estado. Los valores válidos son:
		/// <list type="number">
		/// <item>ON: activa el modo silencioso.</item>
		/// <item>OFF: desactiva el modo silencioso.</item>
		/// </list>
		/// </param>
		public void Quiet(string onOff)
		{
			onOff = onOff.ToLower();

			if(onOff != "on" && onOff != "off")
				throw new ExecuteExceptionInvalidParameter(this.Parser, "state", onOff);

			this._host.Console.Quiet = (onOff == "on");
		}

		/// <summary>
		/// Comando que activa o desactiva el modo "Reanudar".
		/// </summary>
		/// <param name="onOff">
		/// Establece el nuevo estado. Los valores válidos son:
		/// <list type="number">
		/// <item>ON: activa el modo reanudar.</item>
		/// <item>OFF: desactiva el modo reanudar.</item>
		/// </list>
		/// </param>
		public void Resume(string onOff)
		{
			onOff = onOff.ToLower();

			if(onOff != "on" && onOff != "off")
				throw new ExecuteExceptionInvalidParameter(this.Parser, "state", onOff);

			this._host.Console.Resume = (onOff == "on");
		}

		#region Export y Variantes
		/// <summary>
		/// Comando que hace un export ya sea a PDF u a XLS ya sean vistas o la Tabla.
		/// Si el archivo no tiene extensión o la misma no es ".pdf" ni ".xls" el archivo exportado será PDF.
		/// </summary>
		/// <param name="Filename">
		/// Nombre del archivo que se desea exportar. Debe incluir el path absoluto. Si existe otro archivo con el mismo nombre, se muestra un mensaje de confirmación.
		/// </param>
		public void Export(string Filename)
		{
			// The extension is lower-cased and the dot is stripped. For example "C:\r\a.XLS" gives
			// "xls". Unknown or missing extensions, "mht" included, fall back to PDF.
			string Extension = System.IO.Path.GetExtension(Filename).ToLower();
			
			if(Extension.StartsWith("."))
				Extension = Extension.Substring(1);

			switch(Extension)
			{
				case "pdf":
				case "xls":
				case "txt":
				case "new":
					this.Export(Extension, Filename);
					break;

				default:
					this.Export("pdf", Filename);
					break;
			}
		} // Utilizable

		/// <summary>
		/// Comando que exporta de forma automática la Tabla actual.
		/// Si el archivo no tiene extensión o la misma no es válida el archivo exportado será GIF.
		/// </summary>
		/// <param name="Filename">
		/// Nombre del archivo que se desea exportar. Debe incluir el path absoluto. Si existe otro archivo con el mismo nombre, se muestra un mensaje de confirmación.
		/// </param>
		public void ExportTable(string Filename)
		{
			ExportFormatEnum format;
			try
			{
				// An extension the parser rejects falls back to GIF. Only
				// ExecuteExceptionInvalidParameter is caught, so a null file name still throws.
				string ext = System.IO.Path.GetExtension(Filename);
				if(ext.StartsWith("."))
					ext = ext.Substring(1);

				format = this.Parser.ParseExportFormat(ext);
			}
			catch(ExecuteExceptionInvalidParameter)
			{
				format = ExportFormatEnum.GIF;
			}

			this.privateExportTable(format, Filename);

		} // Utilizable
		
		/// <summary>
		/// Comando que exporta de forma automática la Tabla actual.
		/// </summary>
		/// <param name="Format">
		/// String que identifica el formato. Las opciones disponibles son BMP, EMF, JPEG, GIF, PNG, TIFF, HTML, XLS y MS-Excel 
		/// </param>
		/// <param name="Filename">
		/// Nombre del archivo que se desea exportar. Debe incluir el path absoluto. Si existe otro archivo con el mismo nombre, se muestra un mensaje de confirmación.
		/// </param>
		public void ExportTable(string Format, string Filename)
		{
			this.privateExportTable(this.Parser.ParseExportFormat(Format), Filename);
		} // Utilizable

		private void privateExportTable(ExportFormatEnum Format, string Filename)
		{
			this._host.Application.cmdFile.ExportTable(Format, Filename);
		}

		/// <summary>
		/// Comando que exporta lo actualmente abierto en NEWs.
		/// </summary>
		/// <param name="Format">
		/// Identifica el formato del archivo exportado. Los valores válidos son: NEW, XLS o PDF.
		/// </param>
		/// <param name="Filename">
		/// Nombre del archivo que se desea exportar. Debe incluir el path absoluto. Si existe otro archivo con el mismo nombre, se muestra un mensaje de confirmación.
		/// </param>
		public void Export(string Format, string Filename)
		{
			this.Export(Format, Filename, null);
		}

		/// <summary>
		/// Comando que exporta lo actualmente abierto en NEWs.
		/// </summary>
		/// <param name="Format">
		/// Identifica el formato del archivo exportado. Los valores válidos son: NEW, XLS o PDF.
		/// </param>
		/// <param name="Filename">
		/// Nombre del archivo que se desea exportar. Debe incluir el path absoluto. Si existe otro archivo con el mismo nombre, se muestra un mensaje de confirmación.
		/// </param>
		/// <param name="MessageBoxAnswer">Respuesta que se desea dar a los diálogos que vayan saliendo por el camino.</param>
		public void Export(string Format, string Filename, string MessageBoxAnswer)
		{
			// The answer is queued before the format is validated, so an unknown format throws
			// with the answer still queued.
			DialogResult userAnswer = this.GetDialogResultFromParameter(MessageBoxAnswer);
			nMessageBox.AddToAnswerQueue(userAnswer);
						
			switch(Format.ToLower())
			{
				case "xls":
					this._host.Application.cmdFile.ExportXLS(Filename);
					break;

				case "new":
				case "report":
					this._host.Application.cmdFile.SaveAsFile(Filename);
					break;
 
				case "pdf":
					this._host.Application.cmdFile.ExportPDF(Filename);
					break;

				case "txt":
					this._host.Application.cmdFile.ExportText(Filename);
					break;
				case "mht":
					this._host.Application.cmdFile.ExportMHT(Filename);
					break;
				default:
					throw new ExecuteExceptionInvalidParameter(this.Parser, "format", Format);
			}
		
			nMessageBox.ClearAnswersQueue();
		}

		/// <summary>
		/// Comando que importa un archivo NEWs.
		/// </summary>
		/// <param name="Filename">Nombre del archivo en que se desea importar.</param>
		public void Import(string Filename)
		{
			this.Import(Filename, null);
		}

		/// <summary>
		/// Comando que importa un archivo NEWs.
		/// </summary>
		/// <param name="Filename">Nombre del archivo en que se desea abrir.</param>
		/// <param name="MessageBoxAnswer">Respuesta que se desea dar a los diálogos que vayan saliendo por el camino.</param>
		public void Import(string Filename, string MessageBoxAnswer)
		{
			DialogResult userAnswer = this.GetDialogResultFromParameter(MessageBoxAnswer);
			nMessageBox.AddToAnswerQueue(userAnswer);

			this._host.Application.cmdFile.OpenFromFile(Filename);

			nMessageBox.ClearAnswersQueue();
		}

		/// <summary>
		/// Comando que muestra la vista previa antes de proceder a imprimir.
		/// </summary>
		public void PrintPreview()
		{
			this._host.Application.cmdFile.PrintPreview();
		}
		#endregion

		#region Delays and Resumes
		/// <summary>
		/// Comando que realiza la pausa del programa por el tiempo indicado.
		/// </summary>
		/// <param name="Seconds">
		/// El tiempo en segundos que el programa se pausará o las opciones "View" o "Export".
		/// </param>
		public void Pause(string Seconds)
		{
			// "view" and "export" wait for the running query or export instead of sleeping for a
			// fixed time.
			if(Seconds.ToLower() == "view")
			{
				this._host.Application.cmdPivot.WaitQuery();
				return;
			}

			if(Seconds.ToLower() == "export")
			{
				this._host.Application.cmdFile.WaitExport();
				return;
			}

			double sec;

			try
			{
				// Parsing follows the current culture, so "1.5" may be read differently on a
				// comma-decimal system. Negative values skip the sleep. The value is cast to int
				// milliseconds, so anything above roughly 2147483 seconds overflows.
				sec = double.Parse(Seconds);
			}
			catch
			{
				throw new ExecuteExceptionInvalidParameter(this.Parser, "seconds", Seconds);
			}

			if(sec >= 0)
				System.Threading.Thread.Sleep((int)(sec * 1000F));
		}
		#endregion

		/// <summary>
		/// Comando que permite eliminar un elemento de una vista.
		/// </summary>
		/// <param name="ElementType">Tipo de elemento que se desea remover. Puede tomar 2 valores: Dimension o Member.</param>
		/// <param name="ElementName">Id del elemento que se desea eliminar. debe ser igual al valor de SMI</param>
		public void Remove(string ElementType, string ElementName)
		{
			// An element type other than dimension or member is silently ignored, unlike Show and
			// Hide, which throw.
			switch(ElementType.ToLower())
			{
				case "dimension":
					this._host.Application.cmdPivot.RemoveDimension(ElementName);
					break;

				case "member":
					// Member identifiers are passed through TextEncoding.Encode before reaching
					// the pivot, and dimension names are not.
					this._host.Application.cmdPivot.RemoveMember(TextEncoding.Encode(ElementName));
					break;
			}
		}

		#region Navegación histórica
		/// <summary>
		/// Comando que permite navegar por la historia de vistas.
		/// </summary>
		public void Back()
		{
			this._host.Application.cmdView.Back();
		}

		/// <summary>
		/// Comando que permite navegar por la historia de vistas.
		/// </summary>
		public void Forward()
		{
			this._host.Application.cmdView.Forward();
		}
		#endregion

		/// <summary>
		/// Comando que permite realizar DrillUp sobre un miembro determinado del Pivot.
		/// </summary>
		/// <param name="MemberId">Miembro del Pivot sobre el que se desea realizar el DrillUp.</param>
		public void DrillUp(string MemberId)
		{
			this._host.Application.cmdPivot.DrillUp(TextEncoding.Encode(MemberId));
		}

		#region Filtrados
		/// <summary>
		/// Comando que permite filtrar una dimensión de forma aleatoria.
		/// </summary>
		/// <param name="rand">
		/// Siempre el literal "rand". Identifica este comando como RANDOM.
		/// </param>
		/// <param name="DimensionId">Dimensión sobre la que se desea filtrar.</param>
		public void Filter(string rand, string DimensionId)
		{
			this._host.Application.cmdPivot.FilterRand(DimensionId);
		}

		/// <summary>
		/// Comando que permite filtrar un miembro determinado del Pivot.
		/// </summary>
		/// <param name="MemberId">Miembro del Pivot sobre el que se desea filtrar.</param>
		public void Filter(string MemberId)
		{
			this._host.Application.cmdPivot.Filter(TextEncoding.Encode(MemberId));
		}
		#endregion

		/// <summary>
		/// Comando que permite realizar DrillDown sobre un miembro determinado del Pivot.
		/// </summary>
		/// <param name="MemberId">Miembro del Pivot sobre el que se desea realizar el DrillDown.</param>
		public void DrillDown(string MemberId)
		{
			this._host.Application.cmdPivot.DrillDown(TextEncoding.Encode(MemberId));
		}

		/// <summary>
		/// Comando que permite crear un calculo sobre un miembro determinado del Pivot.
		/// </summary>
		/// <param name="MemberId">Miembro del Pivot sobre el que se desea crear el cálculo.</param>
		/// <param name="Name">Nombre del calculo.</param>
		/// <param name="Formula">
		/// Fórmula de cálculo. La fórmula debe utilizar el sintaxis de la expresión MDX. Lamentablemente esto trae aparejado la utilización de la comilla simple
		/// dentro de la fórmula. Para subsanar este problema deben utilizarse pares de comillas en lugar de las simples.
		/// </param>
		public void Calculus(string MemberId, string Name, string Formula)
		{
			this._host.Application.cmdPivot.Calculated(TextEncoding.Encode(MemberId), TextEncoding.Encode(Name), Formula);
		}

		/// <summary>
		/// Comando que permite añadir un semáforo basado en un miembro determinado de un cálculo del Pivot.
		/// </summary>
		/// <param name="MemberId">Miembro del Pivot sobre el que se desea añadir el semáforo.</param>
		/// <param name="lowerValue">Límite inferior de la condición. Puede ser un valor fijo o una dimensión.</param>
		/// <param name="upperValue">Límite superior de la condición. Puede ser un valor fijo o una dimensión.</param>
		/// <param name="BelowTextColor">Color de fuente de letra para los valores inferiores a la condición inferior.</param>
		/// <param name="BelowBackColor">Color de celda para los valores inferiores a la condición inferior.</param>
		/// <param name="BetweenTextColor">Color de fuente de letra para los valores entre las condiciones inferior y superior.</param>
		/// <param name="BetweenBackColor">Color de celda para los valores entre las condiciones inferior y superior.</param>
		/// <param name="AboveTextColor">Color de fuente de letra para los valores superiores a la condición superior.</param>
		/// <param name="AboveBackColor">Color de celda para los valores superiores a la condición superior.</param>
		public void Traffic(string MemberId, string lowerValue, string upperValue, string BelowTextColor, string BelowBackColor, string BetweenTextColor, string BetweenBackColor, string AboveTextColor, string AboveBackColor)
		{
			bool isDimension1;
			
			// A leading "=" marks the limit as a dimension. The "=" is removed, and the remaining
			// text must still parse as a number below.
			if(lowerValue.StartsWith("="))
			{
				// Dimension
				lowerValue = lowerValue.Substring(1);
				isDimension1 = true;
			}
			else
			{
				isDimension1 = false;
			}

			bool isDimension2;

			if(upperValue.StartsWith("="))
			{
				// Dimension
				upperValue = upperValue.Substring(1);
				isDimension2 = true;
			}
			else
			{
				isDimension2 = false;
			}

			double Below = this.Parser.ParseNumber("Below value", lowerValue);
			double Above = this.Parser.ParseNumber("Above value", upperValue);
			Color btc = this.Parser.ParseColor("Below text color", BelowTextColor);
			Color bbc = this.Parser.ParseColor("Below back color", BelowBackColor);
			Color mtc = this.Parser.ParseColor("Between text color", BetweenTextColor);
			Color mbc = this.Parser.ParseColor("Between back color", BetweenBackColor);
			Color atc = this.Parser.ParseColor("Above text color", AboveTextColor);
			Color abc = this.Parser.ParseColor("Above back color", AboveBackColor);

			this._host.Application.cmdPivot.Traffic(TextEncoding.Encode(MemberId), isDimension1, isDimension2, Below, Above, btc, bbc, mtc, mbc, atc, abc);
		}

		/// <summary>
		/// Comando que permite añadir un semáforo basado en un miembro determinado de un cálculo del Pivot.
		/// </summary>
		/// <param name="MemberId">Miembro del Pivot sobre el que se desea añadir el semáforo.</param>
		/// <param name="lowerValue">Límite inferior de la condición. Puede ser un valor fijo o una dimensión.</param>
		/// <param name="upperValue">Límite superior de la condición. Puede ser un valor fijo o una dimensión.</param>
		public void Traffic(string MemberId, string lowerValue, string upperValue)
		{
			// The default colours are green below the lower limit, yellow between the limits and
			// red above, all with black text.
			this.Traffic(MemberId, lowerValue, upperValue, "Black", "Green", "Black", "Yellow", "Black", "Red");
		}

		/// <summary>
		/// Comando que permite eliminar un semáforo basado en un miembro determinado de un cálculo del Pivot.
		/// </summary>
		/// <param name="MemberId">Miembro del Pivot del cálculo del cual se desea eliminar el semáforo.</param>
		public void Traffic(string MemberId)
		{
			this._host.Application.cmdPivot.RemoveTraffic(TextEncoding.Encode(MemberId));
		}

		/// <summary>
		/// Comando que permite ordenar los datos del Pivot.
		/// </summary>
		/// <param name="Order">Sentido del ordenamiento. Los valores válidos son asceding (ascendente), descending (descendente) o none (sobre el sort actualmente activo).</param>
		/// <param name="Tuple">Tupla sobre la que se realizará la operación.</param>
		public void Sort(string Order, string Tuple)
		{
			SortOrder order = this.Parser.ParseOrder(Order);
			this._host.Application.cmdPivot.Sort(order, this.Parser.ParseTuple(Tuple));
		}

		/// <summary>
		/// Comando que permite obtener una cantidad determinada de registros según un ordenamiento de los datos del Pivot.
		/// </summary>
		/// <param name="records">Cantidad de registros que se desea obtener.</param>
		/// <param name="Tuple">Tupla sobre la que se realizará la operación.</param>
		public void Top(int records, string Tuple)
		{
			this._host.Application.cmdPivot.Top(records, this.Parser.ParseTuple(Tuple));
		}

		/// <summary>
		/// Comando que permite obtener una cantidad determinada de registros según un ordenamiento de los datos del Pivot.
		/// </summary>
		/// <param name="records">Cantidad de registros que se desea obtener.</param>
		/// <param name="Tuple">Tupla sobre la que se realizará la operación.</param>
		public void Bottom(int records, string Tuple)
		{
			this._host.Application.cmdPivot.Bottom(records, this.Parser.ParseTuple(Tuple));
		}

		#region Explore y Activate
		/// <summary>
		/// Comando que actualiza el Tree View con los últimos miembros.
		/// </summary>
		public void Update()
		{
			this._host.Application.panExploring.cubeTreeView.Update();
		}

		/// <summary>
		/// Comando que permite cargar una nueva vista a la actualmente activa.
		/// </summary>
		/// <param name="FullCubeReference">
		/// Expresión que identifica el cubo con el formato: [Nombre del servidor OLAP].[Nombre de la BBDD].[Nombre del catálogo (si lo hay)].[Nombre del cubo]
		/// </param>
		public void Explore(string FullCubeReference)
		{
			this._host.Application.cmdPivot.InsertView(FullCubeReference, false);
		}

		/// <summary>
		/// Comando que permite mezclar una nueva vista a la actualmente activa.
		/// </summary>
		/// <param name="FullCubeReference">
		/// Expresión que identifica el cubo con el formato: [Nombre del servidor OLAP].[Nombre de la BBDD].[Nombre del catálogo (si lo hay)].[Nombre del cubo]
		/// </param>
		public void Merge(string FullCubeReference)
		{
			this._host.Application.cmdPivot.InsertView(FullCubeReference, true);
		}

		/// <summary>
		/// Comando que activa una vista existente y le hace visible.
		/// </summary>
		/// <param name="ViewName">Nombre de la vista que se desea activar.</param>
		public void Activate(string ViewName)
		{
			this._host.Application.cmdView.ActivateView(ViewName);
		}
		#endregion

		#region Cualquier control de flujo
		/// <summary>
		/// Comando que permite finalizar una ejecución de programa.
		/// </summary>
		public void End()
		{
			// Flow control works by throwing StackManagmentEvent, which the script runner catches
			// to end the run or manage loops. These commands never return normally.
			throw new StackManagmentEvent(this.Parser, StackEventEnum.EndExecution, null);
		}

		#region Do ... Repeat
		/// <summary>
		/// Comando que se utiliza junto con el comando Repeat y que señala el inicio del bucle.
		/// </summary>
		public void Do()
		{
			// Do and Repeat(cycles) both raise BeginRepeat with the cycle count, and -1 means no count was
			// given. Repeat, Loop and "End Repeat" raise EndRepeat.
			this.Do(-1);
		}

		/// <summary>
		/// Comando que se utiliza junto con el comando Repeat y que señala el inicio del bucle.
		/// Permite establecer la cantidad de ciclos que realizará el bucle, es decir, la cantidad de
		/// veces que debe pasar por la misma instrucción almacenada.
		/// </summary>
		/// <param name="cycles">
		/// La cantidad de ciclos que se ejecutarán.
		/// </param>
		public void Do(int cycles)
		{
			this.Repeat(cycles);
		}

		/// <summary>
		/// Comando que se utiliza junto con el comando Do y que señala el fin del bucle.
		/// </summary>
		public void Repeat()
		{
			this.End("Repeat");
		}

		/// <summary>
		/// Comando que se utiliza junto con el comando Do y que señala el fin del bucle.
		/// Permite establecer la cantidad de ciclos que realizará el bucle, es decir, la cantidad de
		/// veces que debe pasar por la misma instrucción almacenada.
		/// </summary>
		/// <param name="cycles">
		/// La cantidad de ciclos que se ejecutarán.
		/// </param>
		public void Repeat(int cycles)
		{
			// Do delegates here, so Do and Repeat(cycles) raise the same event.
			throw new StackManagmentEvent(this.Parser, StackEventEnum.BeginRepeat, cycles);
		}

		/// <summary>
		/// Comando que se utiliza junto con el comando Do y que señala el fin del bucle.
		/// </summary>
		/// <param name="statement">
		/// Debe ser necesariamente la palabra "Repeat" para que el parser no envíe a error.
		/// </param>
		/// <remarks>
		/// END REPEAT y REPEAT son la misma cosa. Se incluye END REPEAT para mayor compatibilidad con otros lenguajes.
		/// </remarks>
		public void End(string statement)
		{
			// Only "End Repeat" is accepted. Any other word after End is reported as an invalid
			// command.
			switch(statement.ToLower())
			{
				case "repeat":
					throw new StackManagmentEvent(this.Parser, StackEventEnum.EndRepeat, null);
			}

			throw new ExecuteExceptionInvalidCommand(this.Parser, "End " + statement);
		}
		#endregion

		/// <summary>
		/// Comando que se utiliza junto con el comando Do y que señala el fin del bucle.
		/// </summary>
		/// <remarks>
		/// END REPEAT y REPEAT son la misma cosa. Se incluye Loop para compatibilidad con Lotus.
		/// </remarks>
		public void Loop()
		{
			this.End("Repeat");
		}
		#endregion

		#region Mensajerías
		/// <summary>
		/// Comando que despliega un mensaje en una ventana emergente.
		/// </summary>
		/// <param name="Message">El mensaje que se desea desplegar.</param>
		public void Alert(string Message)
		{
			this.MsgBox(Message);
		}

		/// <summary>
		/// Comando que despliega un mensaje en una ventana emergente.
		/// </summary>
		/// <param name="Message">El mensaje que se desea desplegar.</param>
		/// <remarks>
		/// Alert y MsgBox son la misma cosa. Se incluye MsgBox para mayor compatibilidad con otros lenguajes.
		/// </remarks>
		public void MsgBox(string Message)
		{
			// A message that resolves as a Get expression is replaced by its value. For example
			// "Timer" shows the elapsed timer.
			string Value = this.SolveGet(Message, "Message");
			if(Value != null) Message = Value;

			nMessageBox.Show(Message, Tx.Get("MSG_TITLE"));
		}

		/// <summary>
		/// Comando que despliega el mensaje indicado en la pantalla de SHELL.
		/// </summary>
		/// <param name="Message">El mensaje que se desea desplegar.</param>
		public void Echo(string Message)
		{
			string Value = this.SolveGet(Message, "Message");
			if(Value != null) Message = Value;

			this._host.Console.Echo(Message);
		}

		/// <summary>
		/// Comando que despliega el mensaje indicado en la pantalla de SHELL.
		/// </summary>
		/// <param name="Message1">Primer mensaje a desplegar.</param>
		/// <param name="Message2">Segundo mensaje a desplegar.</param>
		/// <param name="Message3">Tercer mensaje a desplegar.</param>
		public void Echo(string Message1, string Message2, string Message3)
		{
			string Value = this.SolveGet(Message1, "Message1");
			if(Value != null) Message1 = Value;
			Value = this.SolveGet(Message2, "Message2");
			if(Value != null) Message2 = Value;
			Value = this.SolveGet(Message3, "Message3");
			if(Value != null) Message3 = Value;

			// Each part is resolved on its own and joined with single spaces.
			this._host.Console.Echo(Message1 + " " + Message2 + " " + Message3);
		}

		/// <summary>
		/// Comando que despliega el mensaje indicado en la pantalla de SHELL.
		/// </summary>
		/// <param name="Message1">Primer mensaje a desplegar.</param>
		/// <param name="Message2">Segundo mensaje a desplegar.</param>
		public void Echo(string Message1, string Message2)
		{
			string Value = this.SolveGet(Message1, "Message1");
			if(Value != null) Message1 = Value;
			Value = this.SolveGet(Message2, "Message2");
			if(Value != null) Message2 = Value;

			this._host.Console.Echo(Message1 + " " + Message2);
		}
		#endregion

		#region Reset
		/// <summary>
		/// Comando que restaura el timer a 0.
		/// </summary>
		/// <param name="Element">Literal "Timer" obligatorio.</param>
		public void Reset(string Element)
		{
			// Only the literal "timer" is accepted, in any case.
			if(Element.ToLower() != "timer")
				throw new ExecuteExceptionInvalidParameter(this.Parser, "element", Element);

			this._host.Console.ResetTimer();
		}
		#endregion

		/// <summary>
		/// Resuelve las variables y atributos de tipo Get.
		/// Esta es la función que resuelve por ejemplo "Value('col', fila)".
		/// </summary>
		/// <param name="elemento">El comando Get que se pretende resolver.</param>
		/// <param name="ParamName">Nombre del parámetro para establecer la excepción en caso de error.</param>
		/// <returns>Un string con el contenido que resuelve el comando Get.</returns>
		private string SolveGet(string elemento, string ParamName)
        {
            // "Timer" alone, or "Value(", "DrillThroughValue(", "File(" or "FilePDF(" at the start,
            // is taken as a Get expression; plain messages such as "Timer expired" or "Values"
            // match none of them, return null and the caller keeps its literal.
            if (elemento.ToLower() == "timer")
            {
                return this._host.Console.Timer.ToString();
            }
            else if (elemento.ToLower().StartsWith("value("))
            {
                string Command;
                int fila, col;
                
                this.Parser.Parse2ParamElement(elemento, out Command, out fila, out col);

                // Script rows and columns are 1-based, so both are shifted to 0-based before
                // reading the pivot cell. Value('A', 5) reads index 4.
                object vObj = this._host.Application.ActiveViewPort.ReportView.Content.ActivePivotTable.GetCellValue(fila - 1, col - 1);
                if (vObj == null)
                    return "null";

                // Commas become dots so a value read under a comma-decimal culture compares the
                // same way in IF and prints uniformly in Echo.
                string v = vObj.ToString().Replace(",", ".");
                return v;
            }
            else if (elemento.ToLower().StartsWith("drillthroughvalue("))
            {
                string Command;
                int col, row;

                this.Parser.Parse2ParamElement(elemento, out Command, out row, out col);

                // Only the column is shifted to 0-based here, and the row is passed as given,
                // unlike the Value case above.
                object vObj = this._host.Application.ActiveViewPort.ReportView.Content.ActivePivotTable.GetDrillThroughCellValue(row, col - 1);
                if (vObj == null)
                    return "null";

                string v = vObj.ToString().Replace(",", ".");
                return v;
            }
            else if (elemento.ToLower().StartsWith("file(") || elemento.ToLower().StartsWith("filepdf("))
            {
                string cmd, file;

                this.Parser.Parse1ParamElement(elemento, out cmd, out file);

                byte[] buffer;
                using (FileStream fs = System.IO.File.OpenRead(file))
                {
                    buffer = new byte[fs.Length];
                    // A single Read is assumed to fill the whole buffer. The file is then decoded
                    // as UTF-8 text whatever its real content.
                    fs.Read(buffer, 0, buffer.Length);
                }

                string content = System.Text.Encoding.UTF8.GetString(buffer);

                if (elemento.ToLower().StartsWith("filepdf"))
                {
                    // For "filepdf" the last "/ID[<" ... ">" span is cut out, leaving the closing
                    // "]". This lets two exports of the same report compare equal even though each
                    // carries a different identifier. If ">]" is absent after the match, IndexOf
                    // returns -1 and Substring throws.
                    int index = content.LastIndexOf("/ID[<");
                    if (index > -1)
                    {
                        int index2 = content.IndexOf(">]", index);
                        content = content.Substring(0, index) + content.Substring(index2, content.Length - index2);
                    }
                }

                return content;
            }

            return null;
        }

		#region If ... Then ... Else ... End If
		/// <summary>
		/// A single-line conditional. Both operands may be Get expressions, and the action is
		/// executed as a new shell command through the parser. The else branch runs only when both
		/// the else keyword and an else action were given.
		/// </summary>
		public void IF(string elemento, string operador, string condicion, string action, string parameter, string elsew, string actionelse, string parameterelse)
		{
			bool cond;
			string S_elemento = this.SolveGet(elemento, "IF-condition");
			if(S_elemento != null) elemento = S_elemento;

			// The operator is checked after the left operand has been resolved, so a bad operator
			// can surface only after a Value or File read has already run.
			if(operador != "=" && operador != ">" && operador != "<" && operador != "<>")
				throw new ExecuteExceptionInvalidParameter(this.Parser, "IF-operator", operador);

			string S_condicion = this.SolveGet(condicion, "IF-condition");
			if(S_condicion != null) condicion = S_condicion;

			cond = this.Comparar(elemento, condicion, operador);

			if(cond)
			{
				this.CallAction(action, parameter);
			}
			else
			{
				if(elsew != null && actionelse != null)
					this.CallAction(actionelse, parameterelse);
			}
		}

		/// <summary>
		/// A string counts as numeric only when it is non-empty and every character is a digit,
		/// minus sign, comma or dot. Anything matching this is sent to Double.Parse, so strings
		/// like "-" or "1-2" pass here but still throw there.
		/// </summary>
		private bool IsNumeric(string cad)
		{
			if(cad == null || cad.Length == 0) return false;
			for(int i = 0; i < cad.Length; i++)
				if("0123456789-,.".IndexOf(cad[i]) == -1) 
					return false;

			return true;
		}

		private bool IsNullValue(string valor)
		{
			return (valor == null || valor.Length == 0);
		}

		/// <summary>
		/// Numeric comparison is used only when both sides look numeric, otherwise the comparison
		/// is ordinal-by-culture on strings. For example "10" &gt; "9" is true numerically, but
		/// "10a" &gt; "9" compares as text and is false.
		/// </summary>
		private bool Comparar(string valor, string condicion, string operador)
		{
			bool Resultado;

			// arreglamos los valores por las dudas
			if(this.IsNumeric(valor) && this.IsNullValue(condicion)) condicion = "0";
			if(this.IsNullValue(valor) && this.IsNumeric(condicion)) valor = "0";

			// Comparamos numericamente si ambos son numéricos
			if(this.IsNumeric(valor) && this.IsNumeric(condicion))
			{
				// Parsing uses the current culture's decimal separator, taken as the character
				// after "1" in 1.5.ToString(). Commas are first turned into dots and every dot
				// then becomes that separator. Under a comma culture "3,25" and "3.25" both parse
				// as 3.25. A value with both a thousands and a decimal mark, such as "1.234,5",
				// makes a string that Double.Parse rejects and throws.
				double val = Double.Parse(valor.Replace(",", ".").Replace(".", 1.5.ToString().Substring(1, 1)));
				double cond = Double.Parse(condicion.Replace(",", ".").Replace(".", 1.5.ToString().Substring(1, 1)));

				if(operador == ">")
					Resultado = (val > cond);
				else if(operador == "<")
					Resultado = (val < cond);
				else if(operador == "<>")
					Resultado = (val != cond);
				else
					Resultado = (val == cond);
			}
				// Comparamos alfabéticamente si no son numéricos
			else
			{
				// String.CompareTo returns a sign, not strictly ±1, on some runtimes. These checks
				// rely on it returning exactly 1 or -1.
				if(operador == ">")
					Resultado = (valor.ToString().CompareTo(condicion) == 1);
				else if(operador == "<")
					Resultado = (valor.ToString().CompareTo(condicion) == -1);
				else if(operador == "<>")
					Resultado = (valor.ToString().CompareTo(condicion) != 0);
				else
					Resultado = (valor.ToString() == condicion);
			}
			return Resultado;
		}
		
		public void IF(string elemento, string operador, string condicion, string action, string parameter, string elsew, string actionelse)
		{
			this.IF(elemento, operador, condicion, action, parameter, elsew, actionelse, null);
		}

		/// <summary>
		/// Comando condicional IF.
		/// Si la condición se cumple se ejecuta la sentencia de confirmación, de lo contrario se ignora la acción.
		/// </summary>
		/// <param name="elemento">Es el elemento que se desea evaluar. Valores válidos son: Variables y Atributos Get.
		/// Por ejemplo: Timer, Value('A', 5)<paramref name="elemento"/></param>
		/// <param name="operador">Es el conector de la condición. Los valores válidos son: =, &lt;, &gt;, &lt;&gt; </param>
		/// <param name="condicion">is the condition that must match.
		/// Valid values can be: Variables, Get attributes and Literals
		/// For example: 1000, 'Hello', Timer, Value('A', 5)<paramref name="condicion"/></param>
		/// <param name="action">Acción que se ejecutará en caso de cumplirse la condición</param>
		/// <param name="parameter">Parámetro de la acción</param>
		public void IF(string elemento, string operador, string condicion, string action, string parameter)
		{
			this.IF(elemento, operador, condicion, action, parameter, null, null, null);
		}

		public void IF(string elemento, string operador, string condicion, string action)
		{
			this.IF(elemento, operador, condicion, action, null, null, null, null);
		}

		/// <summary>
		/// A parameter containing a space is wrapped in double quotes so the parser keeps it as one
		/// argument. A parameter that already contains quotes is wrapped again.
		/// </summary>
		private void CallAction(string action, string parameter)
		{
			if(parameter != null)
			{
				if(parameter.IndexOf(" ")>-1)
					parameter = "\"" + parameter + "\"";
				this.Parser.ExecuteCommand(action + " " + parameter);
			}
			else
				this.Parser.ExecuteCommand(action);
		}
		#endregion

		/// <summary>
		/// Turns a script answer such as "y", "/no" or "Cancel" into the DialogResult queued for
		/// upcoming message boxes. A null input, a lone "/" or an unknown word gives None.
		/// </summary>
		private DialogResult GetDialogResultFromParameter(string MessageBoxAnswer)
		{
			if(MessageBoxAnswer == null) return DialogResult.None;

			MessageBoxAnswer = MessageBoxAnswer.ToLower();

			if(MessageBoxAnswer.StartsWith("/"))
			{
				if(MessageBoxAnswer.Length == 1) return DialogResult.None;

				MessageBoxAnswer = MessageBoxAnswer.Substring(1);
			}

			if(MessageBoxAnswer == "y" || MessageBoxAnswer == "yes")
				return DialogResult.Yes;

			if(MessageBoxAnswer == "n" || MessageBoxAnswer == "no")
				return DialogResult.No;

			if(MessageBoxAnswer == "ok")
				return DialogResult.OK;

			if(MessageBoxAnswer == "c" || MessageBoxAnswer == "cancel")
				return DialogResult.Cancel;

			if(MessageBoxAnswer == "r" || MessageBoxAnswer == "retry")
				return DialogResult.Retry;

			if(MessageBoxAnswer == "i" || MessageBoxAnswer == "ignore")
				return DialogResult.Ignore;

			return DialogResult.None;
		}
	}
}
