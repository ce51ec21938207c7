/*
 * Hovering over a formula shows clickable highlight rectangles over the word under the mouse, and
 * right-clicking their arrow opens a context menu that depends on the word's type. The text is
 * held in an inner RichTextBox. On each mouse move, the hovered word's bounds come from
 * Manager.Parser, and the host classifies the word through ValidationRequired. Ten reusable
 * rectangle controls are placed over the text, one per wrapped line the word spans. A timer hides
 * them once the pointer leaves them. A menu click selects the hovered word while MenuClicked is
 * raised and then restores the caret, and MarkErrors colours reported ranges red.
 */
#region

using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Ixnetra.News.Editor;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Resources;

#endregion

namespace Ixnetra.News.UI.Controls
{
    public class FormulaTextBox : UserControl
    {
        private RichTextBox richTextBox1;
        private IContainer components;
        /// <summary>
        /// Ten overlay rectangles, created on the first hover and kept as child controls of
        /// richTextBox1; a word spanning n lines uses entries 0 to n-1.
        /// </summary>
        private CalculusSelectionRectangle[] _selectionRectangles;
        private ContextMenu popUpMenu;
        private System.Windows.Forms.Timer tmrSelectionRectangles;
        /// <summary>
        /// Its Parser and Syntax are used on every hover and menu popup, so it has to be set before
        /// the user moves the mouse over the text.
        /// </summary>
        public CalculusManager Manager;
        /// <summary>
        /// Written by CanPopUp from the ValidationRequired handler and read by popUpMenu_Popup to
        /// choose which menu items to show.
        /// </summary>
        private WordType _HoveredWordType;
        private int _HoverStartIndex;
        private EventHandler MenuItemClick;
        /// <summary>
        /// The menu item arrays are built once in FormulaTextBox_Load and are re-added to popUpMenu
        /// each time it opens.
        /// </summary>
        private MenuItem[] MemberMenuItems;
        private MenuItem[] ParameterMemberMenuItems;
        private MenuItem[] FunctionMenuItems;
        private MenuItem[] ParameterMenuItems;

        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
        }

        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
        }

        public string SelectedText
        {
            get
            {
                return richTextBox1.SelectedText;
            }
            set
            {
                richTextBox1.SelectedText = value;
            }
        }

        public int SelectionStart
        {
            get
            {
                return richTextBox1.SelectionStart;
            }
            set
            {
                richTextBox1.SelectionStart = value;
            }
        }

        public int SelectionLength
        {
            get
            {
                return richTextBox1.SelectionLength;
            }
            set
            {
                richTextBox1.SelectionLength = value;
            }
        }

        public void Clear()
        {
            richTextBox1.Clear();
        }

        public Boolean HasAtLeastOneMember = false;
        public Boolean IsValid = false;
        private Boolean _cleared = true;
        public bool Cleared
        {
            get { return _cleared;
                }
            set { _cleared = value; }
        }
        /// <summary>
        /// Recolours the whole text black, then restores the caller's selection so the caret does
        /// not jump.
        /// </summary>
        public void ClearErrors()
        {
            int SelectionStart = richTextBox1.SelectionStart;
            int SelectionLength = richTextBox1.SelectionLength;
            richTextBox1.SelectAll();
            richTextBox1.SelectionColor = Color.Black;
            richTextBox1.SelectionStart = SelectionStart;
            richTextBox1.SelectionLength = SelectionLength;
            _cleared = true;
        }

        public override string Text
        {
            get
            {
                return richTextBox1.Text;
            }
            set
            {
                richTextBox1.Text = value;
            }
        }

        /// <summary>
        /// Count of rectangles the last hover used; index selectionLines - 1 is the last rectangle,
        /// the one that carries the arrow.
        /// </summary>
        private int selectionLines = 0;
        /// <summary>
        /// Stays true except while the arrow's right-click shows the menu, so a menu opened any
        /// other way (such as the rectangles' own ContextMenu) is left empty.
        /// </summary>
        private Boolean _cancelPopUp = true;
        /// <summary>
        /// Set while a mouse button is held down inside the text, so drags of the box's own text
        /// are not forwarded to this control's drag events.
        /// </summary>
        private Boolean _cancelDrag = false;
        public DimensionSelection ActiveDimension = null;

        public FormulaTextBox()
        {
            InitializeComponent();
            AllowDrop = true;
        }

        protected override void Dispose(Boolean disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the docked rich text box and the empty context menu, and sets the hide timer to
        /// tick every 500 ms.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.richTextBox1 = new System.Windows.Forms.RichTextBox();
            this.popUpMenu = new System.Windows.Forms.ContextMenu();
            this.tmrSelectionRectangles = new System.Windows.Forms.Timer(this.components);
            this.SuspendLayout();
            // 
            // richTextBox1
            // 
            this.richTextBox1.AcceptsTab = true;
            this.richTextBox1.AllowDrop = true;
            this.richTextBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.richTextBox1.HideSelection = false;
            this.richTextBox1.Location = new System.Drawing.Point(0, 0);
            this.richTextBox1.Name = "richTextBox1";
            this.richTextBox1.Size = new System.Drawing.Size(150, 150);
            this.richTextBox1.TabIndex = 0;
            this.richTextBox1.Text = "";
            this.richTextBox1.TextChanged += new System.EventHandler(this.richTextBox1_TextChanged);

            this.richTextBox1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.richTextBox1_MouseMove);
            // 
            // tmrSelectionRectangles
            // 
            this.tmrSelectionRectangles.Interval = 500;
            this.tmrSelectionRectangles.Tick += new System.EventHandler(this.tmrSelectionRectangles_Tick);
            // 
            // FormulaTextBox
            // 
            this.Controls.Add(this.richTextBox1);
            this.Name = "FormulaTextBox";
            this.Load += new System.EventHandler(this.FormulaTextBox_Load);
            this.ResumeLayout(false);
        }

        private void richTextBox1_MouseMove(object sender, MouseEventArgs e)
        {
            GenerateSelectionRectangle(e);
        }

        private void GenerateSelectionRectangle()
        {
            GenerateSelectionRectangle(null);
        }

        /// <summary>
        /// The pointer's character index is clamped to the last character, then widened to the
        /// word's start and end by the parser. Example: in "A+B" (length 3), a point past the end
        /// gives index 3 and is clamped to 2.
        /// </summary>
        private void GenerateSelectionRectangle(MouseEventArgs e)
        {
            if (richTextBox1.Text == string.Empty) { return; }

            Int32 startsAt = 0;
            // e is dereferenced here, so the parameterless overload that passes null would throw;
            // only the MouseMove path is usable.
            // Mono answers one past the last character for a point beyond the text (Windows: the last one).
            startsAt = Manager.Parser.GetStartingWordIndex(Math.Min(richTextBox1.GetCharIndexFromPosition(new Point(e.X, e.Y)), richTextBox1.Text.Length - 1));
            Int32 endsAt = Manager.Parser.GetEndingWordIndex(startsAt);

            Int32 lines = 0;

            // If the parser's end runs past the text, it is pulled back one character. Example:
            // startsAt 2, endsAt 3, length 3 gives 2 + 2 = 4 > 3, so endsAt becomes 2 and the word
            // is "B".
            if ((endsAt - startsAt) + 1 >= 0)
            {
                if (startsAt + (endsAt - startsAt + 1) > richTextBox1.Text.Length)
                {
                    endsAt--;
                }
                String word = richTextBox1.Text.Substring(startsAt, (endsAt - startsAt) + 1);

                Graphics g = CreateGraphics();
                // The measured height of the word in the box's font is used as the line height,
                // both for counting lines and for sizing the rectangles.
                SizeF strSize = g.MeasureString(word, richTextBox1.Font);
                lines = CalculateLines(strSize.Height, startsAt, endsAt);
                g.Dispose();

                selectionLines = lines;
                if (_selectionRectangles == null) { _selectionRectangles = CreateSelectionRectangles(); }

                GetSelectionRectangles(word, startsAt, endsAt, strSize.Height, lines);

                // The rectangles are shown only when the pointer lies inside one of them and the
                // host classifies the word as a member, function or parameter; otherwise all of
                // them are hidden.
                if (e != null && CheckMousePosition(e, lines))
                {
                    if (CanPopUp(startsAt, endsAt) || e == null)
                    {
                        SetRectanglesVisibility(true, lines);
                        return;
                    }
                }
            }
            SetRectanglesVisibility(false);
        }

        /// <summary>
        /// The vertical distance from the first to the last character is divided by the line height
        /// and one is added. Example: start Y 0, end Y 30, height 15 gives ceil(2) + 1 = 3 lines.
        /// </summary>
        private Int32 CalculateLines(Single height, Int32 startIndex, Int32 endIndex)
        {
            Point endPos = richTextBox1.GetPositionFromCharIndex(endIndex);
            Point startPos = richTextBox1.GetPositionFromCharIndex(startIndex);
            Int32 lines = (Int32)Math.Ceiling((endPos.Y - startPos.Y) / height) + 1;
            return lines;
        }

        /// <summary>
        /// Detaches and discards every rectangle; the next hover then builds a fresh set through
        /// CreateSelectionRectangles.
        /// </summary>
        private void ClearRectangles()
        {
            if (_selectionRectangles == null) { return; }
            for (Int32 i = 0; i < _selectionRectangles.Length; i++)
            {
                richTextBox1.Controls.Remove(_selectionRectangles[i]);
                _selectionRectangles[i].SetVisible(false);
                _selectionRectangles[i] = null;
            }
            _selectionRectangles = null;
        }

        public void SetRectanglesVisibility(Boolean state)
        {
            if (_selectionRectangles == null) { return; }
            SetRectanglesVisibility(state, _selectionRectangles.Length);
        }

        /// <summary>
        /// Only the first n rectangles change. The timer runs only while they are shown, so it can
        /// hide them once the pointer moves away.
        /// </summary>
        public void SetRectanglesVisibility(Boolean state, Int32 n)
        {
            if (_selectionRectangles == null) { return; }
            for (Int32 i = 0; i < n; i++)
            {
                _selectionRectangles[i].SetVisible(state);
            }
            tmrSelectionRectangles.Enabled = state;
        }

        private Boolean CheckMousePosition(Point p)
        {
            return CheckMousePosition(p.X, p.Y, 10);
        }

        private Boolean CheckMousePosition(MouseEventArgs e, Int32 n)
        {
            return CheckMousePosition(e.X, e.Y, n);
        }

        /// <summary>
        /// Bounds are inclusive on all sides and checked against the first n rectangles in the rich
        /// text box's client coordinates; with no rectangles yet, the result is false.
        /// </summary>
        private Boolean CheckMousePosition(Int32 X, Int32 Y, Int32 n)
        {
            if (_selectionRectangles == null) { return false; }

            for (Int32 i = 0; i < n; i++)
            {
                if (X >= (_selectionRectangles[i].Location.X))
                {
                    if (X <= (_selectionRectangles[i].Location.X + _selectionRectangles[i].Width))
                    {
                        if (Y >= _selectionRectangles[i].Location.Y)
                        {
                            if (Y <= _selectionRectangles[i].Location.Y + _selectionRectangles[i].Height)
                            {
                                return true;
                            }
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// The first rectangle starts at the word's first character, and later ones start at the X
        /// of character 0. Each sits one lineSize lower and spans the box width minus 10. The last
        /// rectangle ends 2 pixels before the character after the word and gets the arrow. Example:
        /// start X 40, next-character X 70 gives a width of 28.
        /// </summary>
        private void GetSelectionRectangles(String word, Int32 startsAt, Int32 endsAt, Single lineSize, Int32 lines)
        {
            for (Int32 i = 0; i < lines; i++)
            {
                CalculusSelectionRectangle sr = _selectionRectangles[i];
                sr.Text = word;
                sr.Start = startsAt;
                sr.ShowArrow = false;

                //line calculation
                if (i == 0)
                {
                    sr.Location = new Point(richTextBox1.GetPositionFromCharIndex(startsAt).X,
                            (Int32)(richTextBox1.GetPositionFromCharIndex(startsAt).Y + i * lineSize));

                }
                else
                {
                    sr.Location = new Point(richTextBox1.GetPositionFromCharIndex(0).X,
                            (Int32)(richTextBox1.GetPositionFromCharIndex(startsAt).Y + i * lineSize));
                }
                sr.Size = new Size(richTextBox1.Width - 10, (Int32)lineSize);

                if (i == lines - 1)
                {

                    Point endPos = new Point(richTextBox1.GetPositionFromCharIndex(endsAt + 1).X,
                            ((Int32)(richTextBox1.GetPositionFromCharIndex(endsAt).Y + i * lineSize)));
                    sr.Size = new Size(Math.Abs(endPos.X - sr.Location.X) - 2, (Int32)lineSize);
                    sr.ShowArrow = true;

                }
            }
            // Rectangles left over from an earlier, longer word are hidden so only the current
            // word's lines show.
            for (Int32 i = lines; i < _selectionRectangles.Length; i++)
            {
                _selectionRectangles[i].SetVisible(false);
            }
        }

        /// <summary>
        /// Each rectangle opens popUpMenu, and its arrow's right-click shows the menu. Leaving a
        /// rectangle hides the set. They are added to richTextBox1 so their positions share its
        /// coordinates. Next links them in a ring, and the last one points back to the first.
        /// </summary>
        private CalculusSelectionRectangle[] CreateSelectionRectangles()
        {
            CalculusSelectionRectangle[] rects = new CalculusSelectionRectangle[10];
            for (Int32 i = 0; i < rects.Length; i++)
            {
                CalculusSelectionRectangle rect = new CalculusSelectionRectangle();
                rect.Index = i;
                rect.ContextMenu = popUpMenu;
                rect.Arrow.MouseDown += new MouseEventHandler(_selectionRectangle_MouseDown);
                rect.MouseLeave += new EventHandler(_selectionRectangle_MouseLeave);
                richTextBox1.Controls.Add(rect);
                rects[i] = rect;
            }
            for (Int32 i = 0; i < rects.Length; i++)
            {
                if (i + 1 != rects.Length)
                {
                    rects[i].Next = rects[i + 1];
                }
                else
                {
                    rects[i].Next = rects[0];
                }
            }
            return rects;
        }

        #region Validation events

        /// <summary>
        /// The host fills WordType for the word spanning startPosition to endPosition; only Member,
        /// Function and Parameter make the word clickable.
        /// </summary>
        public delegate void ValidationRequiredDelegate(String Word, Int32 startPosition, Int32 endPosition, out WordType WordType);

        public event ValidationRequiredDelegate ValidationRequired;

        #endregion

        #region Mouse and POP UP Menus

        /// <summary>
        /// endPosition is ignored; the word is looked up again from its start index.
        /// </summary>
        public Boolean CanPopUp(Int32 startPosition, Int32 endPosition)
        {
            return CanPopUp(startPosition);
        }

        #region Método creado para resolver problema en los POP UP
        /// <summary>
        /// Stores the word's start for popUpMenu_Popup. If there is no ValidationRequired
        /// subscriber, or the parser returns no word, the result is false and _HoveredWordType
        /// keeps its earlier value.
        /// </summary>
        public Boolean CanPopUp(Int32 wordIndex)
        {
            String word = Manager.Parser.GetWordByIndex(wordIndex);
            Int32 startPosition = wordIndex;
            Int32 endPosition = Manager.Parser.GetEndingWordIndex(wordIndex);
            this._HoverStartIndex = wordIndex;
            if (this.ValidationRequired != null && word != null)
            {
                this.ValidationRequired(word, startPosition, endPosition, out _HoveredWordType);
                if (_HoveredWordType == WordType.Member || _HoveredWordType == WordType.Function || _HoveredWordType == WordType.Parameter)
                {
                    return true;
                }
                return false;
            }
            return false;
        }
        #endregion

        private int GetWordIndex(int startPosition)
        {
            return WordCount(startPosition) - 1;
        }
        /// <summary>
        /// Counts the words whose start is at or before until. Each step jumps past the current
        /// word's end and then past any following tokens. GetWordIndex subtracts one to make the
        /// count a zero-based index.
        /// </summary>
        public int WordCount(Int32 until)
        {
            Int32 index = 0;
            Int32 wordCount = 0;
            while (index <= until)
            {
                wordCount += 1;
                index = Manager.Parser.GetEndingWordIndex(index) + 1;
                index = GetNextWord(index);
            }

            return wordCount;
        }

        /// <summary>
        /// Moves forward one character at a time while any entry of Manager.Parser.Tokens matches
        /// at the current position. It stops at the first position where none match, or at the end
        /// of the text. Example: if "+" is a token and the text there is "++x", it returns index +
        /// 2.
        /// </summary>
        private Int32 GetNextWord(Int32 index)
        {
            Int32 limit = index - 1;
            Int32 tmpMatch = -1;
            while (tmpMatch != 0)
            {
                tmpMatch = 0;
                limit++;

                if (limit == richTextBox1.Text.Length) { break; }

                foreach (String s in Manager.Parser.Tokens)
                {
                    if (limit + s.Length <= richTextBox1.Text.Length && s == richTextBox1.Text.Substring(limit, s.Length))
                    {
                        tmpMatch++;
                        continue;
                    }
                }
            }
            return limit;
        }

        private void FormulaTextBox_Load(object sender, EventArgs e)
        {
            #region Creacion POP UP
            // In the designer the menus and most event hooks are skipped, because Tx and the
            // handlers are needed only at run time.
            if (!this.DesignMode)
            {
                this.popUpMenu.Popup += new EventHandler(popUpMenu_Popup);
                this.MenuItemClick = new EventHandler(this.MenuItemClick_Click);
                MemberMenuItems = new MenuItem[]
                {
                    
                    new MenuItem(Tx.Get("LBL_CHANGE"), MenuItemClick),
                    new MenuItem("-"),
					new MenuItem(Tx.Get("LBL_DELETE"), MenuItemClick)
                };

                FunctionMenuItems = new MenuItem[]
                {
                    
                    new MenuItem(Tx.Get("LBL_CHANGE"), MenuItemClick),
                    new MenuItem("-"),
					new MenuItem(Tx.Get("LBL_DELETE"), MenuItemClick)
                };

         
                ParameterMenuItems = new MenuItem[]
                {
                    
                    new MenuItem( Tx.Get("LBL_MENU_MEMBER"), MenuItemClick),
                    new MenuItem( Tx.Get("LBL_MENU_FUNCTION"), MenuItemClick),
                    new MenuItem( Tx.Get("LBL_MENU_NUMBER"), MenuItemClick),
                    new MenuItem("-"),
					new MenuItem(Tx.Get("LBL_DELETE"), MenuItemClick)
                };
                this.ParameterMemberMenuItems = new MenuItem[]
                {
                    new MenuItem( Tx.Get("LBL_MENU_MEMBER"), MenuItemClick),
                    new MenuItem("-"),
					new MenuItem(Tx.Get("LBL_DELETE"), MenuItemClick)
                };

                this.Cursor = Cursors.Arrow;

                richTextBox1.KeyDown += new KeyEventHandler(this.richTextBox1_KeyDown);
                richTextBox1.KeyPress += new KeyPressEventHandler(this.richTextBox1_KeyPress);

                richTextBox1.KeyUp += new KeyEventHandler(this.richTextBox1_KeyUp);
                richTextBox1.GotFocus += new EventHandler(this.richTextBox1_GotFocus);
                richTextBox1.LostFocus += new EventHandler(this.richTextBox1_LostFocus);
                richTextBox1.DragOver += new DragEventHandler(richTextBox1_DragOver);
                richTextBox1.DragDrop += new DragEventHandler(richTextBox1_DragDrop);
                richTextBox1.MouseDown += new MouseEventHandler(this.richTextBox1_MouseDown);
                richTextBox1.MouseUp += new MouseEventHandler(this.richTextBox1_MouseUp);
            }
            #endregion
        }

        /// <summary>
        /// Rebuilds the items every time the menu opens. Nothing is added unless the arrow's
        /// right-click opened it (_cancelPopUp false) and the last rectangle is visible.
        /// </summary>
        private void popUpMenu_Popup(object sender, EventArgs e)
        {
            if (!_selectionRectangles[selectionLines - 1].IsVisible) { return; }
            this.popUpMenu.MenuItems.Clear();
            if (!this._cancelPopUp)
            {
                System.Windows.Forms.MenuItem[] mis = null;
                switch (_HoveredWordType)
                {
                    case WordType.Function:
                        {
                            mis = this.FunctionMenuItems;
                            break;
                        }
                    case WordType.Member:
                        {

                            mis = this.MemberMenuItems;
                            break;
                        }
                    case WordType.Parameter:
                        {
                            // The syntax checker fills the parenthesis and bar stacks up to the
                            // hovered parameter; if that is the second bound parameter, only the
                            // member option is offered.
                            ArrayList parentheses = new ArrayList();
                            ArrayList bars = new ArrayList();
                            Manager.Syntax.FindSyntaxErrors(new ArrayList[] { parentheses, bars }, this._HoverStartIndex);
                            bool esMiembro = Manager.Syntax.IsStackOfSecondBoundParameter(parentheses, bars);
                            if (esMiembro)
                                mis = this.ParameterMemberMenuItems;
                            else
                                mis = this.ParameterMenuItems;
                            break;
                        }
                }

                for (int i = 0; i < mis.Length; i++)
                {
                    this.popUpMenu.MenuItems.Add(mis[i]);
                }
            }
        }



        /// <summary>
        /// Opens the menu just below the last rectangle, at its left edge. _cancelPopUp is false
        /// only for the duration of Show, which raises Popup.
        /// </summary>
        private void _selectionRectangle_MouseDown(object sender, MouseEventArgs e)
        {
            #region mouseclick RightButtom
            if (e.Button == MouseButtons.Right)
            {
                _cancelPopUp = false;
                popUpMenu.Show(this.richTextBox1, new Point(
                  _selectionRectangles[selectionLines - 1].Location.X,
                  _selectionRectangles[selectionLines - 1].Location.Y +
                  _selectionRectangles[selectionLines - 1].Size.Height));
                _cancelPopUp = true;
            }
            #endregion
        }
        public event EventHandler MenuClicked;

        /// <summary>
        /// Selects the hovered word, using rectangle 0's Start and Length, while MenuClicked runs,
        /// so handlers can read or replace SelectedText. Afterwards the caret returns to its
        /// earlier position with nothing selected.
        /// </summary>
        private void MenuItemClick_Click(object sender, EventArgs e)
        {
            int restoreSelectionStart = richTextBox1.SelectionStart;
            richTextBox1.SelectionStart = _selectionRectangles[0].Start;
            richTextBox1.SelectionLength = _selectionRectangles[0].Length;
            if (this.MenuClicked != null)
            {
                this.MenuClicked(sender, e);
            }
            richTextBox1.SelectionStart = restoreSelectionStart;
            richTextBox1.SelectionLength = 0;
        }

        #endregion Mouse and POP UP menus

        private void richTextBox1_KeyUp(object sender, KeyEventArgs e)
        {
            this.OnKeyUp(e);
        }

        private void richTextBox1_GotFocus(object sender, EventArgs e)
        {
            this.OnGotFocus(e);
        }

        private void richTextBox1_LostFocus(object sender, EventArgs e)
        {
            this.OnLostFocus(e);
        }

        /// <summary>
        /// Each Point is an inclusive range, X first and Y last. Example: (4, 7) colours the 4
        /// characters from 4 to 7. Earlier marks are cleared first, and the user's selection is
        /// restored afterwards.
        /// </summary>
        public void MarkErrors(ArrayList Points)
        {
            ClearErrors();
            int SelectionStart = richTextBox1.SelectionStart;
            int SelectionLength = richTextBox1.SelectionLength;
            foreach (Point p in Points)
            {
                int length = p.Y - p.X + 1;
                richTextBox1.Select(p.X, length);
                richTextBox1.SelectionColor = Color.Red;
            }
            richTextBox1.SelectionStart = SelectionStart;
            richTextBox1.SelectionLength = SelectionLength;
            _cleared = false;
        }

        public String GetTextInSelectionRectangle()
        {
            // Returns the word from the last hover, or an empty string before any rectangles
            // exist.
            if (_selectionRectangles == null || _selectionRectangles[0] == null) { return String.Empty; }
            return _selectionRectangles[0].Text;
        }

        public void Insert(String txt)
        {
            richTextBox1.SelectedText = txt;
        }
        private void _selectionRectangle_MouseLeave(object sender, EventArgs e)
        {
            SetRectanglesVisibility(false, _selectionRectangles.Length);
        }

        private void richTextBox1_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
        {
            // Drags that start outside the box are passed on to this control's DragOver, and the
            // DragDrop handler below passes on their drops the same way, so the host can accept
            // dropped items.
            if (_cancelDrag) { ; } else { this.OnDragOver(e); }
        }

        private void richTextBox1_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {
            if (_cancelDrag) { ; } else { this.OnDragDrop(e); }
            _cancelDrag = false;
        }

        private void richTextBox1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            _cancelDrag = true;
        }

        private void richTextBox1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            _cancelDrag = false;
        }

        private void richTextBox1_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
        }

        /// <summary>
        /// Every 500 ms while the rectangles are shown, the pointer is converted to client
        /// coordinates and the rectangles are hidden once it is outside all of them.
        /// </summary>
        private void tmrSelectionRectangles_Tick(object sender, EventArgs e)
        {
            if (!this.CheckMousePosition(this.PointToClient(new Point(MousePosition.X, MousePosition.Y)))) { this.SetRectanglesVisibility(false); }
        }

        private void richTextBox1_KeyPress(object sender, KeyPressEventArgs e)
        {
            // For key character 22, the rich text box's own paste is undone. The clipboard's text
            // form is stored back as a plain string and pasted, so only unformatted text enters
            // the box.
            if (e.KeyChar == 22)
            {
                this.richTextBox1.Undo(); //anulo el pegado del RTBox
                object o = Clipboard.GetDataObject().GetData(DataFormats.Text); //obtengo el último texto del clipboard.
                if (o != null)
                {
                    Clipboard.SetDataObject(o.ToString());
                    this.richTextBox1.Paste();
                }
            } 
        }

        private void richTextBox1_TextChanged(object sender, EventArgs e)
        {

        }
    }
}
