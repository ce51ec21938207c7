/*
 * Interprets a line-based command script and defines the base model and view types for report
 * controls. Parser splits a text block into lines. For each line, the first word names a public
 * method of Host.Commands, matched ignoring case and by parameter count. The rest of the line is
 * split into strings, converted to the parameter types and passed by reflection. Commands steer
 * the flow by throwing StackManagmentEvent, which Execute turns into repeat loops or an early
 * stop; other failures surface as ExecuteException subclasses with a one-based line number and a
 * localized message. BaseControl keeps its place and size in page units and raises Notify on
 * change, and BaseControlView listens to that event to move, resize or remove itself.
 */
namespace Ixnetra.News.Scripting {
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Drawing;


	/// <summary>
	/// Base of every script error. The constructor snapshots the parser's current line and raw
	/// command text, so it must be created while that line is still the one being run. Message
	/// formats both through the ERR_EXECUTION resource.
	/// </summary>
	[Serializable]
	public class ExecuteException : Exception {
        public string Command;
        public int Line;

        public ExecuteException(Parser p)
            : base() {
            // Here Line is the zero-based index plus the offset. Parser.Execute overwrites it with
            // the one-based value before rethrowing, so an exception that reaches a caller without
            // passing through Execute keeps the lower figure.
            Line = p.nLineaOffset + p.nLineaActual;
            Command = p.lastCommand;
        }

        public override String Message {
            get {
                return Ixnetra.News.Resources.Tx.Get("ERR_EXECUTION",
                    Line.ToString(), Command);
            }
        }
    }

    /// <summary>
    /// Raised by ExecuteCommand when no public method of Commands has the first word's name in any
    /// letter case; Word keeps the name as typed.
    /// </summary>
    public class ExecuteExceptionInvalidCommand : ExecuteException {
        public string Word;

        public ExecuteExceptionInvalidCommand(Parser p, string word)
            : base(p) {
            Word = word;
        }

        public override String Message {
            get {
                return Ixnetra.News.Resources.Tx.Get("ERR_EXECUTION_INVALID_COMMAND",
                    Word, Line.ToString(), Command);
            }
        }
    }

    /// <summary>
    /// Raised by the Parse helpers and castParameter. Parameter names the argument and Valor holds
    /// the text that could not be read, which some helpers lowercase before reporting it.
    /// </summary>
    public class ExecuteExceptionInvalidParameter : ExecuteException {
        public string Parameter;
        public string Valor;

        public ExecuteExceptionInvalidParameter(Parser p, string parameter, string valor)
            : base(p) {
            Parameter = parameter;
            Valor = valor;
        }

        public override String Message {
            get {
                // Only three arguments go through the lookup; the command text is put in
                // afterwards by replacing a literal %4 in the formatted text.
                return Ixnetra.News.Resources.Tx.Get("ERR_EXECUTION_INVALID_PARAMETER",
                    Parameter, Valor, Line.ToString()).Replace("%4", Command);
            }
        }
    }

    /// <summary>
    /// Raised when the name matches at least one method but none of them takes as many parameters
    /// as the line supplied.
    /// </summary>
    public class ExecuteExceptionInvalidParameterCount : ExecuteException {
        public string Word;

        public ExecuteExceptionInvalidParameterCount(Parser p)
            : base(p) {
        }
        public override String Message {
            get {
                return Ixnetra.News.Resources.Tx.Get("ERR_EXECUTION_INVALID_PARAMETERCOUNT",
                    Line.ToString(), Command);
            }
        }
    }

    /// <summary>
    /// Wraps any exception that is not an ExecuteException when it escapes the loop in
    /// Parser.Execute, so callers of Execute catch one exception family; the message shows the
    /// wrapped exception's message.
    /// </summary>
    public class ExecuteExceptionLiteralError : ExecuteException {
        public Exception exc;

        public ExecuteExceptionLiteralError(Parser p, Exception ex)
            : base(p) {
            exc = ex;
        }

        public override String Message {
            get {
                return Ixnetra.News.Resources.Tx.Get("ERR_EXECUTION_ERROR", exc.Message,
                    Line.ToString(), Command);
            }
        }
    }

    /// <summary>
    /// Owns the script's command object and console window, and exposes the editor application
    /// passed in to them through Application.
    /// </summary>
    public class Host {
        Ixnetra.News.Editor.ApplicationEditor _app;
        internal Ixnetra.News.Editor.ApplicationEditor Application {
            get { return _app; }
        }

        Commands _commands;
        Console _console;

        internal Console Console {
            get { return _console; }
        }

        public Commands Commands {
            get { return _commands; }
        }

        /// <summary>
        /// Commands is built with this host before _app is assigned, so Application still returns
        /// null to anything the Commands constructor does with it; the console gets its Host back
        /// reference only after it is constructed.
        /// </summary>
        public Host(Ixnetra.News.Editor.ApplicationEditor app) {
            _commands = new Commands(this);
            _app = app;
            _console = new Console();
            _console.Host = this;
        }

        /// <summary>
        /// Making the console an owned window of the editor's top-level form before showing it
        /// keeps it above that form and minimized with it, per the usual Win32 owner rules.
        /// </summary>
        public void Show() {
            SetOwner(_console, Application);
            _console.Show();
        }

        [System.Runtime.InteropServices.DllImport("user32.dll", ExactSpelling = true, CharSet = System.Runtime.InteropServices.CharSet.Auto)]
        private static extern IntPtr GetParent(IntPtr hWnd);

        /// <summary>
        /// Writing a handle at GWL_HWNDPARENT through SetWindowLong changes a top-level window's
        /// owner rather than making it a child; the handle written is the outermost ancestor of
        /// parent, found by GetWindowParent.
        /// </summary>
        void SetOwner(System.Windows.Forms.Form form, System.Windows.Forms.Control parent) {
            // primero obtiene el handle de la ventana que se está viendo
            IntPtr handle = GetWindowParent(parent.Handle);
            // luego asigna ese handle a la ventana que queremos
            SetWindowLong(form.Handle, GWL_HWNDPARENT, handle);
        }

        // toma un handle, averigua si es form, si no obtiene el padre y así sigue
        // hasta llegar al handle de la ventana en cuestión
        const int GWL_HWNDPARENT = -8;
        /// <summary>
        /// Follows GetParent until it returns zero, so a control nested in panels resolves to its
        /// top-level window; a handle with no parent is returned unchanged.
        /// </summary>
        IntPtr GetWindowParent(IntPtr h) {
            while (GetParent(h) != IntPtr.Zero) {
                h = GetParent(h);
            }
            return h;
        }

        [System.Runtime.InteropServices.DllImport("user32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto)]
        private static extern IntPtr SetWindowLong(IntPtr hWnd, int nIndex, IntPtr dwNewLong);
    }

    /// <summary>
    /// Holds one script block and runs it line by line against Host.Commands. The line counters and
    /// lastCommand are shared with the exception types, which read them when they are constructed.
    /// </summary>
    public class Parser {
        Host _host;

        string[] _block;
        /// <summary>
        /// Flat list of pairs for open repeat loops: the index of the line that began the loop,
        /// then the repetitions still owed. The innermost loop is the last two entries, and
        /// EndRepeat unboxes the count as int, so the BeginRepeat argument must be a boxed int.
        /// </summary>
        ArrayList RepeatStack = new ArrayList();

        /// <summary>
        /// Added to every reported line number, so a block taken from the middle of a larger text
        /// reports positions in that text; with offset 10, a failure on the block's third line
        /// reports 13.
        /// </summary>
        public void SetNLineaOffset(int n) {
            nLineaOffset = n;
        }

        /// <summary>
        /// Set from outside by CancelPlay and checked after each executed line; Execute clears it
        /// on entry, so a cancel issued before a run has no effect.
        /// </summary>
        bool bCancelledPlay = false;
        internal int nLineaOffset = 0;
        internal int nLineaActual = 0;
        internal string lastCommand = "";

        public void CancelPlay() {
            bCancelledPlay = true;
        }

        internal Parser(Host host) {
            _host = host;
        }

        /// <summary>
        /// Removing carriage returns first lets CRLF and LF text both give one entry per line; a
        /// trailing newline adds an empty last entry, which ExecuteCommand skips as blank.
        /// </summary>
        public void ParseBlock(string block) {
            if (block == null) {
                _block = null;
                return;
            }
            _block = block.Replace("\r", "").Split('\n');
        }
        public void Execute() {
            int lineFrom = 1; // default start from line 1
            Execute(ref lineFrom);
        }

        internal void Execute(ref int lineFrom) {
            // Loop state never carries over between runs, so a resumed run starts with no open
            // repeat loops even when it resumes inside one.
            RepeatStack.Clear();
            bCancelledPlay = false;
            if (_block == null) {
                return;
            }
            try {
                // Converts the one-based start to an index; a lineFrom beyond the block runs
                // nothing.
                for (int i = lineFrom - 1; i < _block.Length; i++) {

                    nLineaActual = i;
                    // ejecutar el comando
                    try {
                        ExecuteCommand(_block[nLineaActual]);
                    }
                    catch (StackManagmentEvent sme) {
                        switch (sme.type) {
                            case StackEventEnum.EndExecution:
                                return;
                            case StackEventEnum.BeginRepeat:
                                // The pushed index is the repeat line itself. On a later EndRepeat
                                // the loop's i++ moves past it, so the BeginRepeat is not run
                                // again and does not push a second pair.
                                RepeatStack.Add(i);
                                RepeatStack.Add(sme.argument);
                                break;
                            // Trace: "Repeat 3" at index 2, body at 3–4, end at 5. The stack holds
                            // [2,3]. The first end leaves 2 and sets i to 2, so the body runs
                            // again from 3; the second leaves 1; the third reaches 0, pops the
                            // pair and falls through to index 6, for three runs of the body. An
                            // end with no open loop indexes position -1, and that exception is
                            // reported as ExecuteExceptionLiteralError.
                            case StackEventEnum.EndRepeat:
                                // hay que ver en qué nivel se está
                                // la última es la cantidade de repeticiones que falta
                                int veces = (int)RepeatStack[RepeatStack.Count - 1];
                                veces--; // una más...
                                if (veces == 0) { // terminado ya todas las repeticiones
                                    // borrar esos elementos del stack
                                    RepeatStack.RemoveAt(RepeatStack.Count - 1);
                                    RepeatStack.RemoveAt(RepeatStack.Count - 1);
                                }
                                else {
                                    // marcar cuantas repeticiones faltan
                                    RepeatStack[RepeatStack.Count - 1] = veces;
                                    // y volver a empezar
                                    i = (int)RepeatStack[RepeatStack.Count - 2];
                                }
                                break;
                        }
                    }

                    // Pumping the message queue after each line keeps the UI painting and lets a
                    // CancelPlay issued from a click take effect at the check below, which ends
                    // the run without an exception.
                    System.Windows.Forms.Application.DoEvents();
                    if (bCancelledPlay) break;
                }
            }
            catch (ExecuteException ee) {
                // nLineaActual is zero-based, so adding one gives the line number users see.
                ee.Line = nLineaActual + 1 + nLineaOffset;
                lineFrom = nLineaActual + 2; // saltar de linea
                throw ee;
            }
            catch (Exception exc) {
                var e = new ExecuteExceptionLiteralError(this, exc);
                e.Line = nLineaActual + 1 + nLineaOffset;
                lineFrom = nLineaActual + 2; // saltar de linea
                throw e;
            }
        }

        // ejecuta un comendo del News Script language
        public void ExecuteCommand(string Command) {
            try {
                // Recorded first so that any exception built below reports the full original line.
                lastCommand = Command;

                var CommandTrim = Command.Trim();
                if (CommandTrim.Length == 0) return;
                if (Command.TrimStart().StartsWith("//")) return;

                // separar la primera partecita, esta debe corresponder a un método que ejecuta
                // comando como tal y luego, separando por coma texto a pasarle como
                // parámetro, luego usando reflection llamar a método pasándole
                // el texto también para que analice esos datos
                string commandname;
                // The name ends at the first space, or at a comparison operator, since
                // TomarHastaDelimitador also splits there; "x=1" therefore looks for a method
                // named x with the parameters "=" and "1".
                CommandTrim = TomarHastaDelimitador(CommandTrim, ' ', true, out commandname);
                var list = SplitParameters(CommandTrim, true);
                object[] oparams;

                // GetMethods lists every public method of the runtime type, including those
                // inherited from object, so their names resolve too. The scan stops at the first
                // method whose name and parameter count both match, so among overloads that differ
                // only in parameter types, the one earlier in the array is used.
                System.Type type = _host.Commands.GetType();
                System.Reflection.MethodInfo[] oArrayMethodInfo = type.GetMethods();
                int i = -1;
                string comandoMin = commandname.ToLower();
                bool exixteMetodo = false;
                while (++i < oArrayMethodInfo.Length) {
                    if (oArrayMethodInfo[i].Name.ToLower() == comandoMin) {
                        exixteMetodo = true;
                        if (oArrayMethodInfo[i].GetParameters().Length == list.Count)
                            break;

                    }
                }
                // exixteMetodo records a name match even when the scan ran to the end, which
                // separates an unknown command from a wrong number of arguments.
                if (!exixteMetodo)
                    throw new ExecuteExceptionInvalidCommand(this, commandname);
                else if (i == oArrayMethodInfo.Length)
                    throw new ExecuteExceptionInvalidParameterCount(this);

                // Arguments stay strings until castParameter converts each to its declared type.
                // With no arguments, null is passed, which Invoke accepts for a method without
                // parameters.
                if (list.Count > 0) {
                    oparams = new object[list.Count];
                    System.Reflection.ParameterInfo[] p = oArrayMethodInfo[i].GetParameters();
                    for (int icount = 0; icount < list.Count; icount++) {
                        oparams[icount] = castParameter(p[icount], list[icount]);
                    }
                }
                else oparams = null;

                oArrayMethodInfo[i].Invoke(_host.Commands, oparams);
            }
            catch (System.Reflection.TargetInvocationException tie) {
                throw tie.InnerException;
            }
            catch (ExecuteException ee) {
                throw ee;
            }
            catch (Exception exc) {
                if (exc is ExecuteException) throw exc;
                else throw new ExecuteException(this);
            }
        }

        /// <summary>
        /// Matches the text against the enum's names ignoring case and casts the match's position
        /// in GetNames to the enum, so the result is that member only while the members' values run
        /// 0, 1, 2… in order. Unknown text raises ExecuteExceptionInvalidParameter with the
        /// lowercased text.
        /// </summary>
        internal RestrictionsEnum ParseRestrictionsEnum(string parameterName, string parameter) {
            parameter = parameter.ToLower();
            string[] names = Enum.GetNames(typeof(RestrictionsEnum));
            for (var i = 0; i < names.Length; i++) {
                if (names[i].ToLower() == parameter) return (RestrictionsEnum)i;
            }
            throw new ExecuteExceptionInvalidParameter(this, parameterName, parameter);
        }

        /// <summary>
        /// Reads numbers in the current culture and allows any number style, unlike castParameter's
        /// invariant parse. With en-US settings "1,5" reads as 15, because the comma is a group
        /// separator, while castParameter would give 1.5.
        /// </summary>
        internal double ParseNumber(string parameterName, string parameter) {
            double dRes;
            if (double.TryParse(parameter,
                System.Globalization.NumberStyles.Any,
                System.Globalization.NumberFormatInfo.CurrentInfo, out dRes))
                return dRes;
            else
                throw new ExecuteExceptionInvalidParameter(this, parameterName, parameter);
        }

        /// <summary>
        /// Six or eight hex digits are read as one integer: bits 16 and up become red, the next
        /// byte green, the lowest byte blue, so "FF8000" gives 255, 128, 0. Other text is taken as
        /// a color name. Any parse or range failure is reported as an invalid parameter.
        /// </summary>
        internal Color ParseColor(string parameterName, string parameter) {
            try {
                if (IsHexaColor(parameter)) {
                    int color = int.Parse(parameter, System.Globalization.NumberStyles.HexNumber);
                    return Color.FromArgb(color >> 16, (color >> 8) & 0xff, color & 0xff);
                }
                else
                    return Color.FromName(parameter);
            }
            catch {
                throw new ExecuteExceptionInvalidParameter(this, parameterName, parameter);
            }
        }

        /// <summary>
        /// True only for exactly six or eight characters that are all hex digits in either case;
        /// "red" or "Bisque" fall through to named colors.
        /// </summary>
        private bool IsHexaColor(string cad) {
            if (cad.Length != 6 && cad.Length != 8) return false;
            cad = cad.ToLower();
            for (int i = 0; i < cad.Length; i++) {
                if ("0123456789abcdef".IndexOf(cad[i]) == -1) return false;
            }
            return true;
        }

        /// <summary>
        /// Inverse of ParseOrder: the tokens it returns are accepted back because ParseOrder
        /// lowercases; any value outside the three members gives null.
        /// </summary>
        internal static string OrderToString(System.Windows.Forms.SortOrder order) {
            switch (order) {
                case System.Windows.Forms.SortOrder.Ascending:
                    return "ASC";
                case System.Windows.Forms.SortOrder.Descending:
                    return "DESC";
                case System.Windows.Forms.SortOrder.None:
                    return "NONE";
                default:
                    return null;
            }
        }
        /// <summary>
        /// Inverse of ParseAxe in the same way, with null for any other FillDirection value.
        /// </summary>
        internal static string AxeToString(
            Ixnetra.News.UI.Controls.FillDirection axe) {
            switch (axe) {
                case Ixnetra.News.UI.Controls.FillDirection.ROWS:
                    return "ROWS";
                case Ixnetra.News.UI.Controls.FillDirection.COLUMNS:
                    return "COLUMNS";
                default:
                    return null;
            }
        }

        /// <summary>
        /// Trims and ignores case; the error reports the lowercased text under the name Axe.
        /// </summary>
        internal Ixnetra.News.UI.Controls.FillDirection ParseAxe(string axe) {
            axe = axe.Trim().ToLower();
            if (axe == "rows") {
                return Ixnetra.News.UI.Controls.FillDirection.ROWS;
            }
            else if (axe == "columns") {
                return Ixnetra.News.UI.Controls.FillDirection.COLUMNS;
            }
            else
                throw new ExecuteExceptionInvalidParameter(this, "Axe", axe);

        }
        /// <summary>
        /// Same rules as ParseAxe, for asc, desc and none, reporting errors under Direction.
        /// </summary>
        internal System.Windows.Forms.SortOrder ParseOrder(string order) {
            order = order.Trim().ToLower();
            if (order == "asc") {
                return System.Windows.Forms.SortOrder.Ascending;
            }
            else if (order == "desc") {
                return System.Windows.Forms.SortOrder.Descending;
            }
            else if (order == "none") {
                return System.Windows.Forms.SortOrder.None;
            }
            else
                throw new ExecuteExceptionInvalidParameter(this, "Direction", order);

        }

        #region methods

        /// <summary>
        /// Converts one split argument to the method's declared parameter type. Fractional types
        /// accept a comma or a point as the decimal mark, because the comma is replaced and the
        /// invariant culture is used ("2,5" gives 2.5). Integers and bytes use the current culture,
        /// and bool goes through ParseBool. Any failure, including an unsupported type, becomes
        /// ExecuteExceptionInvalidParameter naming the parameter and its text.
        /// </summary>
        object castParameter(System.Reflection.ParameterInfo parameterInfo, object parameter) {
            try {
                System.Type tipo = parameterInfo.ParameterType;
                if (tipo == typeof(string))
                    return (string)parameter;
                else if (tipo == typeof(int))
                    return int.Parse((string)parameter);
                else if (tipo == typeof(float))
                    return float.Parse(parameter.ToString().Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture);
                else if (tipo == typeof(double))
                    return double.Parse(parameter.ToString().Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture);
                else if (tipo == typeof(decimal))
                    return decimal.Parse(parameter.ToString().Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture);
                else if (tipo == typeof(byte))
                    return byte.Parse((string)parameter);
                else if (tipo == typeof(long))
                    return long.Parse((string)parameter);
                else if (tipo == typeof(bool))
                    return ParseBool((string)parameter);
                else
                    throw new Exception("The NEWS Script Parser cannot call a function with parameters of type " + tipo.Name);
            }
            catch {
                string txt = "";
                try {
                    txt = parameter as string;
                }
                catch {
                }
                throw new ExecuteExceptionInvalidParameter(this, parameterInfo.Name, txt);
            }
        }
        /// <summary>
        /// Reads ELEM(x,y): the name before "(" is lowercased and x and y are integers, so "Cell(2,
        /// 3)" gives "cell", 2, 3. Positions found in the original string are used on the
        /// lowercased copy, which has the same length. Any format error is reported under the name
        /// IF-condition.
        /// </summary>
        internal void Parse2ParamElement(string param, out string ele, out int x, out int y) {
            try {
                string pAux = param.ToLower();
                int pos = param.IndexOf("(");
                if (pos == -1) throw new Exception();
                ele = pAux.Substring(0, pos);

                pAux = pAux.Substring(pos + 1);
                pos = pAux.IndexOf(",");
                if (pos == -1) throw new Exception();
                x = int.Parse(pAux.Substring(0, pos));

                pAux = pAux.Substring(pos + 1);
                pos = pAux.IndexOf(")");
                if (pos == -1) throw new Exception();
                y = int.Parse(pAux.Substring(0, pos));
            }
            catch {
                throw new ExecuteExceptionInvalidParameter(this, "IF-condition", param);
            }
        }

        /// <summary>
        /// Reads ELEM(value). The name is lowercased; the value is trimmed and loses one leading
        /// and one trailing quote of either kind, each checked separately, so Text("Hello") gives
        /// "text" and Hello. The value ends at the first ")", so a value containing one is cut
        /// there.
        /// </summary>
        internal void Parse1ParamElement(string param, out string ele, out string x) {
            // parametro viene asi: ELEM(valor)
            // donde valor puede tener comillas al princpio y al final que hay que remover
            try {
                string pAux = param;
                int pos = param.IndexOf("(");
                if (pos == -1) throw new Exception();
                // no hacemos toLower en valor porque puede ser un texto con mayusculas adentro
                ele = pAux.Substring(0, pos).ToLower();

                pAux = pAux.Substring(pos + 1);
                pos = pAux.IndexOf(")");
                if (pos == -1) throw new Exception();
                x = pAux.Substring(0, pos);
                x = x.Trim();
                if (x.StartsWith("\"") || x.StartsWith("'")) x = x.Substring(1);
                if (x.EndsWith("\"") || x.EndsWith("'")) x = x.Substring(0, x.Length - 1);
            }
            catch {
                throw new ExecuteExceptionInvalidParameter(this, "IF-condition", param);
            }
        }

        /// <summary>
        /// Decodes each member and joins them as "{a, b}"; an empty array yields an empty string
        /// rather than "{}".
        /// </summary>
        internal static string TupleToString(string[] Tuple) {
            string sRes = "{";
            foreach (string ss in Tuple) {
                sRes += Ixnetra.News.Olap.Helper.TextEncoding.Decode(ss) + ", ";
            }
            if (sRes.Length == 1)
                return "";
            else
                return sRes.Substring(0, sRes.Length - 2) + "}";
        }
        /// <summary>
        /// Strips one outer brace at each end and splits without comparison-operator handling. Each
        /// member is then passed through TextEncoding.Encode; TupleToString applies Decode on the
        /// way back.
        /// </summary>
        internal string[] ParseTuple(string Tuple) {
            if (Tuple.StartsWith("{")) Tuple = Tuple.Substring(1);
            if (Tuple.EndsWith("}")) Tuple = Tuple.Substring(0, Tuple.Length - 1);
            ArrayList list = SplitParameters(Tuple, false);

            string[] res = new string[list.Count];
            list.CopyTo(res);
            for (int i = 0; i < res.Length; i++) {
                res[i] = Ixnetra.News.Olap.Helper.TextEncoding.Encode(res[i]);
            }
            return res;
        }
        /// <summary>
        /// Tokenizer for parameter text. Each pass skips spaces and one comma, then picks the end
        /// by the first character: a quoted token ends at the same quote and loses both quotes, a
        /// bracketed one keeps its opening bracket and gets its closing one appended, and anything
        /// else ends at a space. For "my file.png", png (the first token in double quotes) the
        /// result is my file.png and png.
        /// </summary>
        internal static ArrayList SplitParameters(string parametersLine, bool useCompareOperators) {
            ArrayList list = new ArrayList();
            string sWhat = parametersLine;
            string par;
            char terminator;
            while (sWhat.Length > 0) {
                sWhat = sWhat.TrimStart();
                if (sWhat.StartsWith(",")) sWhat = sWhat.Substring(1);
                if (sWhat.StartsWith("'"))
                    terminator = '\'';
                else if (sWhat.StartsWith("\""))
                    terminator = '\"';
                else if (sWhat.StartsWith("("))
                    terminator = ')';
                else if (sWhat.StartsWith("["))
                    terminator = ']';
                else if (sWhat.StartsWith("{"))
                    terminator = '}';
                else
                    terminator = ' ';

                // Only the opening quote is removed here; the closing one is consumed as the
                // delimiter. A lone quote as the last character stays and yields an empty token.
                if (terminator == '\"' || terminator == '\'') {
						if (sWhat.Length > 1) sWhat = sWhat.Substring(1);
					}

                sWhat = TomarHastaDelimitador(sWhat, terminator, useCompareOperators, out par);
                // TomarHastaDelimitador drops the delimiter, so closing brackets are appended back
                // and "(a, b)" comes out unchanged; nested brackets end at the first closing one.
                if (terminator == ')'
                    || terminator == ']'
                    || terminator == '}'
                    ) {
						par += terminator;
					}
                // Plain words split only at spaces: "a, b" yields a and b once the trailing comma
                // is trimmed, while "a,b" stays one token.
                if (terminator == ' ' && par.EndsWith(",")) par = par.Substring(0, par.Length - 1);
                if (sWhat.StartsWith(",")) sWhat = sWhat.Substring(1);
                list.Add(par);
            }
            return list;
        }

        /// <summary>
        /// Case-insensitive; wmf maps to EMF, and both jpeg and jpg map to JPG. Any other text is
        /// an invalid format.
        /// </summary>
        internal Ixnetra.News.UI.Controls.ExportFormatEnum ParseExportFormat(string format) {
            if (format.ToLower() == "bmp")
                return Ixnetra.News.UI.Controls.ExportFormatEnum.BMP;
            else if (format.ToLower() == "emf" || format.ToLower() == "wmf")
                return Ixnetra.News.UI.Controls.ExportFormatEnum.EMF;
            else if (format.ToLower() == "png")
                return Ixnetra.News.UI.Controls.ExportFormatEnum.PNG;
            else if (format.ToLower() == "txt")
                return Ixnetra.News.UI.Controls.ExportFormatEnum.TXT;
            else if (format.ToLower() == "gif")
                return Ixnetra.News.UI.Controls.ExportFormatEnum.GIF;
            else if (format.ToLower() == "jpeg" || format.ToLower() == "jpg")
                return Ixnetra.News.UI.Controls.ExportFormatEnum.JPG;
            else
                throw new ExecuteExceptionInvalidParameter(this, "format", format);
        }

        /// <summary>
        /// Accepts yes, true, 1, y and s, or no, false, 0 and n, after trimming and lowercasing.
        /// Anything else throws InvalidCastException, which castParameter reports as an invalid
        /// parameter.
        /// </summary>
        static bool ParseBool(string s) {
            switch (s.Trim().ToLower()) {
                case "yes":
                case "true":
                case "1":
                case "y":
                case "s":
                    return true;
                case "no":
                case "false":
                case "0":
                case "n":
                    return false;
                default:
                    throw new InvalidCastException(
                        Ixnetra.News.Resources.Tx.Get("ERR_CAST", s));
            }

        }

        /// <summary>
        /// Splits remainderLine at the first delimit: the text before it goes to word, the text
        /// after it is returned, and the delimiter itself is dropped. With no delimiter, word takes
        /// everything and "" is returned.
        /// </summary>
        static string TomarHastaDelimitador(
            string remainderLine
            , char delimit
            , bool useCompareOperators
            , out string word) {

            int pos = remainderLine.IndexOf(delimit);

            // A ']' followed by '.' is skipped, so "[Sales].[Year] x" ends at the second ']' and
            // SplitParameters rebuilds "[Sales].[Year]". The skip applies only when at least two
            // characters follow the bracket.
            if (delimit == ']') // Estamos en EL PROBLEMA
            {
                while (pos != -1 && pos + 1 < remainderLine.Length - 1 && remainderLine[pos + 1] == '.')
                    pos = remainderLine.IndexOf(delimit, pos + 1);
                // Código a romper, el CloseBracket pertenece a un multiple cubename identifier y NO  a un tuplelist.
            }

            if (pos == -1) pos = remainderLine.Length;

            // With a space delimiter and operators enabled, comparison operators become their own
            // tokens. A leading "<>" is one token; any other leading =, < or > is one character,
            // so ">=" gives ">" then "=". Otherwise the word stops at the earliest space or
            // operator after its first character. Because one character at pos is always dropped,
            // that character is duplicated first so the operator or value survives: "a=b" returns
            // word a and remainder "=b".
            if (delimit == ' ') { // Estamos en un Coamndo NO en un Parametro
                if (useCompareOperators) {
                    if (remainderLine.StartsWith("<>")) {
                        pos = 2;
                        remainderLine = remainderLine.Insert(pos, remainderLine.Substring(pos, 1));
                    }
                    else if (remainderLine.Length > 0 && "=><".IndexOf(remainderLine[0]) != -1) {
                        pos = 1;
                        remainderLine = remainderLine.Insert(pos, remainderLine.Substring(pos, 1));
                    }
                    else {
                        int aux = remainderLine.IndexOf('=', 1);
                        if (aux != -1) {
                            pos = Math.Min(pos, aux);
                        }
                        aux = remainderLine.IndexOf('<', 1);
                        if (aux != -1) {
                            pos = Math.Min(pos, aux);
                        }
                        aux = remainderLine.IndexOf('>', 1);
                        if (aux != -1) {
                            pos = Math.Min(pos, aux);
                        }
                        // When the earliest stop is a space, nothing is inserted and the space is
                        // the dropped character.
                        if (pos < remainderLine.Length
                            && "=><".IndexOf(remainderLine[pos]) != -1) {
                            remainderLine = remainderLine.Insert(pos, remainderLine.Substring(pos, 1));
                        }
                    }
                }
            }

            word = remainderLine.Substring(0, pos);
            if (pos + 1 < remainderLine.Length) {
                return remainderLine.Substring(pos + 1);
            }
            return "";
        }
        #endregion


    }

    /// <summary>
    /// Not an error. Commands throw it to ask Execute for a flow change, and argument carries the
    /// repeat count for BeginRepeat. Execute catches it per line, so its message only appears when
    /// it escapes, for instance from ExecuteCommand called on its own.
    /// </summary>
    public class StackManagmentEvent : ExecuteException {

        public StackEventEnum type;
        public object argument;

        public StackManagmentEvent(Parser p, StackEventEnum Type, object Argument)
            : base(p) {
            argument = Argument;
            type = Type;
        }

        public override String Message {
            get {
                return Ixnetra.News.Resources.Tx.Get("ERR_INVALID_STACK_OP_IN_SINGLE");
            }
        }
    }
}

namespace Ixnetra.News.UI.Controls {

	using System;
	using System.Collections.Generic;
	using System.Drawing;
	using System.Windows.Forms;
	using Ixnetra.News.PageLayout;


	/// <summary>
	/// Marker with no data; here it tags Version, Left, Top, Width, Height, IsSelected and Page.
	/// </summary>
	[AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, Inherited = true, AllowMultiple = false)]
	public class DoNotSaveAttribute : Attribute {
		public DoNotSaveAttribute() {
		}
	}

	/// <summary>
	/// Root of report elements: a Notify event for change messages, and persistence by handing the
	/// whole object to a PropertyBag.
	/// </summary>
	[Serializable]
	public abstract class BaseElement {
		public delegate void NotifyDelegate(NotifyEnum Notification);
		private NotifyDelegate Notify_Event;

		[DoNotSave]
		public abstract short Version {get;}

		/// <summary>
		/// Synchronized accessors lock on the instance while the delegate list changes.
		/// </summary>
		public event NotifyDelegate Notify {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {Notify_Event += value;}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {Notify_Event -= value;}
		}

		/// <summary>
		/// Lets other code in the assembly raise Notify, which RaiseNotify limits to derived
		/// classes.
		/// </summary>
		internal void internalRaiseNotify(NotifyEnum Notification) {
			RaiseNotify(Notification);
		}

		protected void RaiseNotify(NotifyEnum Notification) {
			if (Notify_Event != null)
				Notify_Event(Notification);
		}

		public void SaveProperties(PropertyBag PropertyBag) {
			PropertyBag.SaveObject(this);
		}

		public void LoadProperties(PropertyBag PropertyBag) {
			PropertyBag.LoadObject(this);
		}
	}

	/// <summary>
	/// A control placed on a Page, with position and size in page units; changes raise Notify so
	/// that its view can follow them.
	/// </summary>
	[Serializable]
	public abstract class BaseControl : BaseElement {

		private System.EventHandler TitleChanged_Event;

		public event System.EventHandler TitleChanged {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {TitleChanged_Event += value;}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {TitleChanged_Event -= value;}
		}

		private Page _Page;
		protected UnitX _Left;
		protected UnitY _Top;
		protected UnitX _Width;
		protected UnitY _Height;

		/// <summary>
		/// The single-coordinate setters notify on every assignment, even of an equal value, unlike
		/// Location and Size.
		/// </summary>
		[DoNotSave]
		public UnitX Left {
			get {return _Left;}
			set {_Left = value; RaiseNotify(NotifyEnum.CONTROL_MOVE);}
		}
		[DoNotSave]
		public UnitY Top {
			get {return _Top;}
			set {_Top = value; RaiseNotify(NotifyEnum.CONTROL_MOVE);}
		}
		[DoNotSave]
		public UnitX Width {
			get {return _Width;}
			set {_Width = value; RaiseNotify(NotifyEnum.CONTROL_RESIZE);}
		}
		[DoNotSave]
		public UnitY Height {
			get {return _Height;}
			set {_Height = value; RaiseNotify(NotifyEnum.CONTROL_RESIZE);}
		}
		[DoNotSave]
		public bool IsSelected {
			// Requires Page and its Report to be set; for a control that is not on a page, this
			// property cannot be read.
			get {return Page.Report.ActiveSelection.Controls.Contains(this);}
		}
		public string Name;
		public string Description;

		/// <summary>
		/// Copies through a PropertyBag into a new instance of the runtime type, which therefore
		/// needs a public parameterless constructor. Only what PropertyBag saves is copied, and the
		/// clone has no Page, since only SetPage and MoveToPage assign one.
		/// </summary>
		public virtual BaseControl Clone() {
			PropertyBag pb = new PropertyBag();
			SaveProperties(pb);
			BaseControl bc = (BaseControl)Activator.CreateInstance(this.GetType());
			bc.LoadProperties(pb);
			return bc;
		}

		public virtual string GetTitle() {return this.GetType().Name;}

		public virtual string GetTooltip() {return "";}

		public abstract CellToExport[][] GetCellsToExport();

		public virtual CellToExport[][] GetCellsToExportAdditional() {return null;}

		public abstract void RefreshForExport();

		public virtual string GetTitleAdditional() {return null;}

		public virtual bool HasAdditionalPageToExport {
			get {return false;}
		}

		/// <summary>
		/// Derived controls call this after their title changes; BaseControlView then updates the
		/// text and tooltip of its tab.
		/// </summary>
		protected void OnTitleChanged() {
			if (TitleChanged_Event != null) TitleChanged_Event(this, new EventArgs());
		}

		public virtual void Connect(){ }

		/// <summary>
		/// Compares the int conversions of the old and new coordinates, so a change that leaves
		/// both equal is stored without a CONTROL_MOVE notification; a change to either coordinate
		/// raises one notification for both.
		/// </summary>
		public PointUnit Location {
			get { return new PointUnit(Left, Top); }
			set {
				bool changed = ((int)_Left != (int)value.X || (int)_Top != (int)value.Y);
				_Left = value.X;
				_Top = value.Y;
				if (changed) RaiseNotify(NotifyEnum.CONTROL_MOVE);
			}
		}

		/// <summary>
		/// Same rule as Location: one CONTROL_RESIZE when the int conversion of either dimension
		/// changes.
		/// </summary>
		public SizeUnit Size {
			get { return new SizeUnit(Width, Height); }
			set {
				bool changed = ((int)_Height != (int)value.Height || (int)_Width != (int)value.Width);
				_Height = value.Height;
				_Width = value.Width;
				if (changed) RaiseNotify(NotifyEnum.CONTROL_RESIZE);
			}
		}

		[DoNotSave]
		public Page Page {
			get {return _Page;}
		}

		/// <summary>
		/// Removes the control from its current page first, then sets Location, so the move
		/// notification fires while Page still names the old page; _Page is switched last, after
		/// the target collection holds the control.
		/// </summary>
		internal void MoveToPage(Page TargetPage, PointUnit NewLocation) {
			Page.Controls.Remove(this, true);
			Location = NewLocation;
			TargetPage.Controls.Add(this);
			_Page = TargetPage;
		}

		/// <summary>
		/// Removes through the owning page's collection, so _Page must be set.
		/// </summary>
		public virtual void Delete() {
			_Page.Controls.Remove(this);
		}

		/// <summary>
		/// Only records the back reference; it does not add the control to that page's Controls.
		/// </summary>
		internal void SetPage(Page Page) {
			_Page = Page;
		}
	}

	/// <summary>
	/// Windows Forms base for element views: holds the model element and a unit converter built
	/// from the view's own Graphics.
	/// </summary>
	public class BaseElementView : UserControl {
		protected internal BaseElement _Content;
		private System.ComponentModel.Container components = null;
		private Ixnetra.News.PageLayout.Converter _converter;

		public Ixnetra.News.PageLayout.Converter Converter {
			get { return _converter; }
		}

		/// <summary>
		/// Returns the view itself if it is a ReportView, otherwise the nearest ReportView
		/// ancestor, and null while the view is not placed under one.
		/// </summary>
		public ReportView ReportView {
			get {
				Control par = this;
				if (par is ReportView)
					return (ReportView)par;
				while (par.Parent != null && !(par.Parent is ReportView)) {
					par = par.Parent;
				}
				if (par.Parent is ReportView) 
					return (ReportView)par.Parent;
				else 
					return null;
			}
		}

		internal float internalZoom {
			get { return Zoom; }
		}

		/// <summary>
		/// Falls back to 1 when no ReportView encloses the view, so sizes are then left unscaled.
		/// </summary>
		protected float Zoom {
			get {
				ReportView rep = ReportView;
				if (rep != null) {
					return rep.Zoom;
				}
				else return 1;
			}
		}

		/// <summary>
		/// Unlike the public constructor, this skips InitializeComponent; both call CreateGraphics
		/// at once, which creates the window handle.
		/// </summary>
		protected BaseElementView() {
			_converter = new Ixnetra.News.PageLayout.Converter(CreateGraphics());
		}
		public BaseElementView(BaseElement Content) {
			InitializeComponent();
			if (Content != null) {
				_Content = Content;
			}
			_converter = new Ixnetra.News.PageLayout.Converter(CreateGraphics());
		}

		private void Control_Notify(NotifyEnum Notification) {
		}

		public BaseElement Content {
			get {
				return _Content;
			}
		}

		protected override void Dispose(bool disposing) {
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent() {
			// 
			// BaseElementView
			// 
			this.Name = "BaseElementView";
		}
	}

	/// <summary>
	/// View of a BaseControl in the report. It subscribes to the control's Notify and TitleChanged
	/// events and reacts by placing itself, updating its tab or removing itself.
	/// </summary>
	public class BaseControlView : BaseElementView {
		public delegate void SelectionChangedDelegate();

		/// <summary>
		/// Esta propiedad es solo de referencia, no asignar como miembro,
		/// no podemos poner toda la arquitectura de referencias por overhead.
		/// Mas que nada para encontrar el Pagina.
		/// </summary>
		internal PageView PageView = null;

		/// <summary>
		/// Selection overlay, rearranged after each move or resize of this view when set, and
		/// cleared on delete.
		/// </summary>
		internal SelectionView SelectionCanva;

		/// <summary>
		/// Passing null leaves Content null and subscribes to nothing.
		/// </summary>
		protected BaseControlView() : base(null) { }

		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Notify is bound to the virtual Control_Notify, so overrides in derived views receive the
		/// notifications.
		/// </summary>
		public BaseControlView(BaseControl Content) : base(Content) {
			InitializeComponent();
			_Content = Content;
			Content.Notify += new BaseElement.NotifyDelegate(Control_Notify);
			Content.TitleChanged += new EventHandler(Content_TitleChanged);
		}

		public BaseControl Content {
			get {
				return (BaseControl)_Content;
			}
		}

		internal void internalControl_Notify(NotifyEnum Notification) {
			Control_Notify(Notification);
		}

		/// <summary>
		/// CONTROL_CREATING lays the view out while it is hidden and CONTROL_CREATE shows it, so
		/// the view appears already placed; PAGE_VIEW_CHANGED re-runs both move and resize.
		/// </summary>
		protected virtual void Control_Notify(NotifyEnum Notification) {
			switch (Notification) {
				case NotifyEnum.CONTROL_CREATING:
					Visible = false;
					NF_Move();
					NF_Resize();
					break;
				case NotifyEnum.CONTROL_MOVE:
					NF_Move();
					break;
				case NotifyEnum.CONTROL_RESIZE:
					NF_Resize();
					break;
				case NotifyEnum.PAGE_VIEW_CHANGED:
					NF_Move();
					NF_Resize();
					break;
				case NotifyEnum.CONTROL_CREATE:
					Visible = true;
					NF_Move();
					NF_Resize();
					break;
				// Removes the tab whose Tag is this view, then the view from PageView and from its
				// parent, unhooks Notify and disposes. The removing delegate equals the one added
				// because delegates compare by target and method. PageView must be set here, since
				// its ReportView is read first.
				case NotifyEnum.CONTROL_DELETED: {
						ReportView rep = PageView.ReportView;
						for (int i = 0; i < rep.tabViews.TabPages.Count; i++) {
							if (rep.tabViews.TabPages[i].Tag == this) {
								rep.tabViews.TabPages.RemoveAt(i);
								break;
							}
						}
						rep.tabViews.RefreshTabPageHeaders();
						if (PageView != null) {
							PageView.ControlViews.Remove(this);
						}
						if (Parent != null) {
							Parent.Controls.Remove(this);
						}
						Content.Notify -= new BaseElement.NotifyDelegate(Control_Notify);
						SelectionCanva = null;
						Dispose();
						break;
					}
			}
		}

		/// <summary>
		/// In ControlLayout mode the view fills its parent. Otherwise the control's size in units
		/// is converted to pixels and scaled by Zoom; a width converting to 200 px at zoom 1.5
		/// gives 300 px. ReportView must be set, and in ControlLayout mode Parent must be too.
		/// </summary>
		private void NF_Resize() {
			if (ReportView._ViewStyle == ViewStyleEnum.ControlLayout) {
				Size = Parent.Size;
				if (SelectionCanva != null) SelectionCanva.Rearrange();
			}
			else {
				float fZoom = Zoom;

				int width2 = (int)(fZoom * ReportView.Converter.UnitToPixelX(Content.Width));
				int height2 = (int)(fZoom * ReportView.Converter.UnitToPixelY(Content.Height));
				Size = new Size(width2, height2);
				if (SelectionCanva != null) SelectionCanva.Rearrange();
			}
		}

		/// <summary>
		/// In ControlLayout mode the view sits at the parent's origin. Otherwise it is placed at
		/// the page content origin plus the scaled offset: origin (20, 30), Left 100 px, Top 40 px
		/// and zoom 2 give (220, 110). PageView and ReportView must be set.
		/// </summary>
		private void NF_Move() {
			if (ReportView._ViewStyle == ViewStyleEnum.ControlLayout) {
				Location = new Point(0, 0);
				if (SelectionCanva != null) SelectionCanva.Rearrange();
			}
			else {
				Point pag = PageView.PageContentLocation;
				float fZoom = Zoom;

				int pxleft = (int)(fZoom * ReportView.Converter.UnitToPixelX(Content.Left));
				int pytop = (int)(fZoom * ReportView.Converter.UnitToPixelY(Content.Top));
				Location = new Point(pag.X + pxleft, pag.Y + pytop);
				if (SelectionCanva != null) SelectionCanva.Rearrange();
			}
		}

		protected override void Dispose(bool disposing) {
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent() {
			// 
			// BaseControlView
			// 
			this.Name = "BaseControlView";
		}

		/// <summary>
		/// Finds the tab whose view shows the sender and copies the sender's title and tooltip to
		/// it. Every tab's Tag must be a BaseControlView, since each is cast before comparing.
		/// Nothing happens while the view has no ReportView.
		/// </summary>
		private void Content_TitleChanged(object sender, EventArgs e) {
			BaseControl bc = (BaseControl)sender;
			ReportView rep = ReportView;
			if (rep == null) return;
			foreach (TabPage tp in rep.tabViews.TabPages) {

				if (((BaseControlView)tp.Tag).Content == sender) {
					tp.Text = bc.GetTitle();
					tp.ToolTipText = bc.GetTooltip();
					rep.tabViews.RefreshTabPageHeaders();
					break;
				}
			}
		}
	}
}
