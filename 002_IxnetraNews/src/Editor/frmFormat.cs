/*
 * A WinForms user control edits the formatting of a list of Format objects, for table cells or for
 * chart parts, depending on flags passed in. The constructor or the Valid setter runs init(),
 * which loads the reference format _formatDefault into every tab. Any field a FormatFull marks as
 * conflicted is shown blank or indeterminate, and the same field on the default is overwritten
 * with an empty marker. On Apply, Validations checks the scale and max-value boxes, SaveValues
 * reads the controls into the scratch _format, and ApplyChanges copies _format into each list
 * item; then the Apply event hands the same list and the chosen target to listeners. The
 * _initializing and _cancelChanged flags stop event handlers from reacting to changes the code
 * makes itself.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using Ixnetra.News.UI;
using Ixnetra.News.Resources;
using Ixnetra.UI.Controls;
using Ixnetra.News.Windows.Forms;

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// Summary description for frmFormat.
	/// </summary>
	public class frmFormat : System.Windows.Forms.UserControl
	{
		#region Private Fields

		/// <summary>
		/// The formats being edited. ApplyChanges writes into these same objects, and the Apply
		/// event passes this list on. It is replaced by reference, not copied, by the constructor
		/// and the Formats setter.
		/// </summary>
		private ArrayList _formats = new ArrayList();
        /// <summary>
        /// Scratch format filled by SaveValues from the controls and copied into every item of
        /// _formats. The same instance is reused across applies, so a field SaveValues does not
        /// touch keeps its earlier value.
        /// </summary>
        private Format _format = new Format();
		/// <summary>
		/// Re-entrancy guard for udScalingFactor_ValueChanged. It is set while init or the handler
		/// itself writes udScalingFactor.Value, so those writes are not counted as a user step.
		/// </summary>
		private bool _cancelChanged = false;
		/// <summary>
		/// Previous spinner value. The handler compares the new value against it to decide whether
		/// the user stepped up or down.
		/// </summary>
		private decimal _scalingLastValue = 1;
		private System.ComponentModel.Container components = null;
		public Ixnetra.News.Windows.Forms.nTabControl tabControl1;
		private System.Windows.Forms.Label lblColor;
		private System.Windows.Forms.ComboBox cmbBottom;
		private System.Windows.Forms.Label lblBottom;
		private System.Windows.Forms.ComboBox cmbTop;
		private System.Windows.Forms.Label lblTop;
		private System.Windows.Forms.ComboBox cmbLeft;
		private System.Windows.Forms.Label lblLeft;
		private System.Windows.Forms.ComboBox cmbRight;
		private System.Windows.Forms.Label lblRight;
		private System.Windows.Forms.CheckBox chkUseSame;
        /// <summary>
        /// Reference format that seeds the controls in init. SaveValues reads back from it for any
        /// blank selection, and init overwrites its conflicted fields with markers such as -1, 0 or
        /// empty.
        /// </summary>
        private Format _formatDefault;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnOK;
		private Label label4;
		private ColorPicker pctBorderColor;
		private Label label6;
		private NumericUpDown udDecimalPositions;
		private CheckBox chkThousandSeparator;
		private ComboBox cmbSymbol;
		private Label label15;
		private Panel panSymbol;
		private Panel panThousandSeparator;
		private NumericUpDown udScalingFactor;
		private Label label17;
		private Label label19;
		private ListBox lstCategory;
		private TextBox txtPrefix;
		private TextBox txtSuffix;
		private Panel panMisc;
		private Panel panNegativeNumbers;
		private Label label20;
		private ListView lstvExamples;
		public ComboBox cmbApplyTo;
		private Label lblApplyTo;
		/// <summary>
		/// Target chosen in cmbApplyTo, set by the OK and Apply handlers. The Apply event sends it
		/// out. If no combo text matches, it keeps its previous value.
		/// </summary>
		public FormattableItemsEnum ApplyTo;
		/// <summary>
		/// The lbl_ texts are filled once in InitializeFirstRun, except lbl_bars, which init sets
		/// from the flags. Targets are matched by text equality with the selected combo item, so
		/// each label must differ from the others.
		/// </summary>
		private string lbl_all;
		private string lbl_column_header;
		private string lbl_content;
		private string lbl_row_header;
		/// <summary>
		/// Chosen in init from the flags, checked in the order SeriesIn, Lines, Slices. It stays
		/// unset if none of these flags is present.
		/// </summary>
		private string lbl_bars;
		private string lbl_reference;
		private string lbl_axis;
		private string lbl_series;
		private BorderComboBox bcmbTop;
		private BorderComboBox bcmbBottom;
		private BorderComboBox bcmbLeft;
		private BorderComboBox bcmbRight;
		private Label label27;
		private Label label28;
		private Label label29;
		private Label label30;
		private Label label31;
		private Label label32;
		private Label label33;
		private Label label34;
		private nGroupBox groupBox3;
		private FontComboBox cmbFontType;
		private CheckBox chkItalic;
		private CheckBox chkUnderlined;
		private CheckBox chkBold;
		private Label lblFontStyle;
		private ComboBox cmbFontSize;
		private Label lblFontSize;
		private Label lblFontType;
		private nGroupBox groupBox4;
		private ColorPicker pctBackColor;
		private ColorPicker pctFontColor;
		private Label lblBackColor;
		private Label lblFontColor;
		private string lbl_selection;	
		private Panel panCustom;
		private nGroupBox grpCustom;
        private System.Windows.Forms.TabPage tabNumber;
        private System.Windows.Forms.TabPage tabFont;
        private System.Windows.Forms.TabPage tabBorder;
        private System.Windows.Forms.TabPage tabGraph;
        private System.Windows.Forms.Label label18;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.TextBox txtSuffixNegative;
        private System.Windows.Forms.TextBox txtSuffixZero;
        private System.Windows.Forms.TextBox txtPrefixNegative;
        private System.Windows.Forms.TextBox txtPrefixZero;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.CheckBox chkUnderlineNegative;
        private System.Windows.Forms.CheckBox chkUnderlineZero;
        private System.Windows.Forms.CheckBox chkItalicNegative;
        private System.Windows.Forms.CheckBox chkItalicZero;
        private System.Windows.Forms.CheckBox chkBoldNegative;
        private System.Windows.Forms.CheckBox chkBoldZero;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.Label label11;
        private ColorPicker pckBackColorNegative;
        private System.Windows.Forms.Label label10;
        private ColorPicker pckBackColorZero;
        private ColorPicker pckColorNegative;
        private ColorPicker pckColorZero;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label label7;

		#endregion

		/// <summary>
		/// Setting Valid re-runs init. False switches the control to the not-valid message; true
		/// reloads every tab from _formatDefault.
		/// </summary>
		public bool Valid {
			get {
				return _valid;
			}
			set {
				_valid = value;
				init();
			}
		}

		/// <summary>
		/// The setter only stores the flags, and shows the not-valid message for Nothing. It does
		/// not call init, so other flag values take effect on the next init, for example through
		/// the Valid setter.
		/// </summary>
		public FormattableItemsEnum Fie
		{
			get {return _fie;}
			set 
			{
				_fie = value;
				if (_fie == Ixnetra.UI.Controls.FormattableItemsEnum.Nothing)
				{
					NotValid();
				}
			}
		}

		public Format FormatDefault
		{
			get {return _formatDefault;}
			set {_formatDefault = value;}
		}

		/// <summary>
		/// Replacing the list does not reload the controls. Only the next apply writes into the new
		/// items.
		/// </summary>
		public ArrayList Formats
		{
			get {return _formats;}
			set {_formats = value;}
		}

		/// <summary>
		/// Chains with a null list and Nothing, so a control built this way starts in the not-valid
		/// state.
		/// </summary>
		public frmFormat() : this(null, null, FormattableItemsEnum.Nothing)
		{
		}
        Panel panCustom1;
        Label label35;
        TextBox txtScale;
        ColorPicker pckMissing;
        Label label1;
        ComboBox cmbAlignment;
        Label label3;
        nGroupBox grpCell;
        CheckBox chkShowNumbers;
        MultiColorPicker multiColorPicker1;
        nButton btnApply;
        Panel panel1;
        nPanelBordered panPanelInferior;
        ComboBox cmbType;
        Label label16;
        Label label21;
        RadioButton rdoRows;
        RadioButton rdoColumns;
        Label label22;
        Label lblNotValid;
        /// <summary>
        /// Starts true, so the constructor's _valid test only matters if the field changes before
        /// init runs.
        /// </summary>
        private bool _valid = true;
        nGroupBox label2;
        TextBox txtMaxValue;
        Label label23;
        /// <summary>
        /// Raised by btnApply_Click after SaveValues has already copied the edited values into
        /// every list item. Handlers receive that same ArrayList and the chosen target.
        /// </summary>
        public event ApplyDelegate Apply;
        /// <summary>
        /// Power-of-ten exponent behind udScalingFactor. For example, 2 means 100 and -3 means
        /// 0.001. init syncs it from the loaded value, and the change handler steps it by one.
        /// </summary>
        int _scalingFactorActualValue = 0;
		/// <summary>
		/// Controls must exist before anything is loaded, so InitializeComponent comes first. Flags
		/// of Nothing show the not-valid message. A non-null list stores its arguments and runs
		/// init. With valid flags but a null list, nothing is loaded and the designer state stays
		/// as built.
		/// </summary>
		public frmFormat(ArrayList f, Format formatDefault, FormattableItemsEnum fie)
		{
			InitializeComponent();
			if (fie == FormattableItemsEnum.Nothing 
				|| _valid == false)
			{
				NotValid();
			}
			else if (f != null)
			{
				_formats = f;
				_formatDefault = formatDefault;
				_fie = fie;
				init();
			}

			// Applied after init on every path, so the bottom panel's left border colour does not
			// depend on whether loading happened.
			panPanelInferior.LeftBorderColor = News.Windows.Forms.Paleta.GrisLinea;
        }

        /// <summary>
        /// Builds a new Format with every field set to a fixed baseline: top-centre alignment,
        /// white back colour, black Arial 9, two decimals, scaling factor 1, gray missing colour,
        /// empty prefixes and suffixes, non-bold zero and negative styles, and black width-1
        /// borders on all four sides.
        /// </summary>
        Format GenerateFormatDefault()
        {
            Format f = new Format();
            f.Alignment = System.Drawing.ContentAlignment.TopCenter;
            f.BackColor = System.Drawing.Color.White;
            f.Bold = Ixnetra.UI.Controls.TriState.False;
            f.Decimals = 2;
            f.FontColor = System.Drawing.Color.Black;
            f.FontFamily = "Arial";
            f.FontSize = 9;
            f.Italic = Ixnetra.UI.Controls.TriState.False;
            f.MissingColor = Color.Gray;
            f.Prefix = string.Empty;
            f.ScalingFactor = 1;
            f.Suffix = string.Empty;
            f.ThousandSeparator = false;
            f.Underlined = TriState.False;
            f.Zeros.BackColor = Color.White;
            f.Zeros.Bold = TriState.False;
            f.Zeros.FontColor = Color.Black;
            f.Zeros.Italic = TriState.False;
            f.Zeros.Prefix = string.Empty;
            f.Zeros.Suffix = string.Empty;
            f.Zeros.Underlined = TriState.False;
            f.Negatives.BackColor = Color.White;
            f.Negatives.Bold = TriState.False;
            f.Negatives.FontColor = Color.Black;
            f.Negatives.Italic = TriState.False;
            f.Negatives.Prefix = string.Empty;
            f.Negatives.Suffix = string.Empty;
            f.Negatives.Underlined = TriState.False;
            f.Border.Top = 1;
            f.Border.Bottom = 1;
            f.Border.Left = 1;
            f.Border.Right = 1;
            f.Border.Color = System.Drawing.Color.Black;
            return f;
        }

        /// <summary>
        /// Fills only the fields whose IsNull flag is set, using the same baseline values as the
        /// parameterless overload, and returns the same instance changed in place. For example, a
        /// format with FontSize 12 and no family keeps 12 and gets Arial. Border styles, scale, max
        /// value and chart settings are not touched.
        /// </summary>
        Format GenerateFormatDefault(Format f)
        {
            if (f.AlignmentIsNull)
            {
                f.Alignment = System.Drawing.ContentAlignment.TopCenter;
            }
            if (f.BackColorIsNull)
            {
                f.BackColor = System.Drawing.Color.White;
            }
            if (f.BoldIsNull)
            {
                f.Bold = Ixnetra.UI.Controls.TriState.False;
            }
            if (f.DecimalsIsNull)
            {
                f.Decimals = 2;
            }
            if (f.FontColorIsNull)
            {
                f.FontColor = System.Drawing.Color.Black;
            }
            if (f.FontFamilyIsNull)
            {
                f.FontFamily = "Arial";
            }
            if (f.FontSizeIsNull)
            {
                f.FontSize = 9;
            }
            if (f.ItalicIsNull)
            {
                f.Italic = Ixnetra.UI.Controls.TriState.False;
            }
            if (f.MissingColorIsNull)
            {
                f.MissingColor = Color.Gray;
            }
            if (f.PrefixIsNull)
            {
                f.Prefix = string.Empty;
            }
            if (f.ScalingFactorIsNull)
            {
                f.ScalingFactor = 1;
            }
            if (f.SuffixIsNull)
            {
                f.Suffix = string.Empty;
            }
            if (f.ThousandSeparatorIsNull)
            {
                f.ThousandSeparator = false;
            }
            if (f.UnderlinedIsNull)
            {
                f.Underlined = TriState.False;
            }
            if (f.Zeros.BackColorIsNull)
            {
                f.Zeros.BackColor = Color.White;
            }
            if (f.Zeros.BoldIsNull)
            {
                f.Zeros.Bold = TriState.False;
            }
            if (f.Zeros.FontColorIsNull)
            {
                f.Zeros.FontColor = Color.Black;
            }
            if (f.Zeros.ItalicIsNull)
            {
                f.Zeros.Italic = TriState.False;
            }
            if (f.Zeros.PrefixIsNull)
            {
                f.Zeros.Prefix = string.Empty;
            }
            if (f.Zeros.SuffixIsNull)
            {
                f.Zeros.Suffix = string.Empty;
            }
            if (f.Zeros.UnderlinedIsNull)
            {
                f.Zeros.Underlined = TriState.False;
            }
            if (f.Negatives.BackColorIsNull)
            {
                f.Negatives.BackColor = Color.White;
            }
            if (f.Negatives.BoldIsNull)
            {
                f.Negatives.Bold = TriState.False;
            }
            if (f.Negatives.FontColorIsNull)
            {
                f.Negatives.FontColor = Color.Black;
            }
            if (f.Negatives.ItalicIsNull)
            {
                f.Negatives.Italic = TriState.False;
            }
            if (f.Negatives.PrefixIsNull)
            {
                f.Negatives.Prefix = string.Empty;
            }
            if (f.Negatives.SuffixIsNull)
            {
                f.Negatives.Suffix = string.Empty;
            }
            if (f.Negatives.UnderlinedIsNull)
            {
                f.Negatives.Underlined = TriState.False;
            }
            if (f.Border.TopIsNull)
            {
                f.Border.Top = 1;
            }
            if (f.Border.BottomIsNull)
            {
                f.Border.Bottom = 1;
            }
            if (f.Border.LeftIsNull)
            {
                f.Border.Left = 1;
            }
            if (f.Border.RightIsNull)
            {
                f.Border.Right = 1;
            }
            if (f.Border.ColorIsNull)
            {
                f.Border.Color = System.Drawing.Color.Black;
            }
            return f;
        }

        /// <summary>
        /// True means not-valid mode: the apply label and combo, the tabs and the Apply button are
        /// hidden and only lblNotValid shows. False reverses every one of these. lblNotValid fills
        /// panel1, the same panel that holds the apply combo.
        /// </summary>
        private void SwitchableControls(bool state)
        {
            lblApplyTo.Visible = !state;
            cmbApplyTo.Visible = !state;
            tabControl1.Visible = !state;
            btnApply.Visible = !state;
            lblNotValid.Visible = state;
        }

        /// <summary>
        /// Used by the constructor, the Fie setter and init whenever there is nothing that can be
        /// formatted.
        /// </summary>
        private void NotValid()
        {
            SwitchableControls(true);
            lblNotValid.Text = Tx.Get("LBL_VALID_CONTROL");
        }

        /// <summary>
        /// Collects the controls whose designer Text holds keys such as LBL_TOP: or CMD_APPLY and
        /// passes them in one array to Tx.ReplaceTags. The array length must match the 63
        /// assignments, indices 0 to 62, so adding a control means enlarging the array. Index 34 is
        /// this control itself.
        /// </summary>
        private void ReplaceTags()
        {
            Control[] c = new Control[63];
            c[0] = this.lblBackColor;
            c[1] = this.lblBottom;
            c[2] = this.lblColor;
            c[3] = this.lblFontColor;
            c[4] = this.lblFontSize;
            c[5] = this.lblFontStyle;
            c[6] = this.lblFontType;
            c[7] = this.lblLeft;
            c[8] = this.lblRight;
            c[9] = this.lblTop;
            c[10] = this.label1;
            c[11] = this.label10;
            c[12] = this.label11;
            c[13] = this.label12;
            c[14] = this.label13;
            c[15] = this.label14;
            c[16] = this.label15;
            c[17] = this.label17;
            c[18] = this.label18;
            c[19] = this.label19;
            c[20] = this.label2;
            c[21] = this.label3;
            c[22] = this.label4;
            c[23] = this.label5;
            c[24] = this.label6;
            c[25] = this.label7;
            c[26] = this.label8;
            c[27] = this.label9;
            c[28] = this.label20;
            c[29] = this.btnCancel;
            c[30] = this.btnOK;
            c[31] = this.tabFont;
            c[32] = this.tabNumber;
            c[33] = this.tabBorder;
            c[34] = this;
            c[35] = this.chkBold;
            c[36] = this.chkItalic;
            c[37] = this.chkUnderlined;
            c[38] = this.chkUseSame;
            c[39] = this.chkThousandSeparator;
            c[40] = this.btnApply;
            c[41] = label27;
            c[42] = label28;
            c[43] = label29;
            c[44] = label30;
            c[45] = label31;
            c[46] = label32;
            c[47] = label33;
            c[48] = label34;
            c[49] = this.tabGraph;
            c[50] = lblApplyTo;
            c[51] = this.chkShowNumbers;
            c[52] = this.grpCell;
            c[53] = this.grpCustom;
            c[54] = this.groupBox3;
            c[55] = this.groupBox4;
            c[56] = label35;
            c[57] = rdoColumns;
            c[58] = rdoRows;
            c[59] = this.label16;
            c[60] = this.label21;
            c[61] = this.label22;
            c[62] = this.label23;
            Tx.ReplaceTags(c);
        }

		/// <summary>
		/// Loads every control from _formatDefault. For each field it first sets a neutral control
		/// state, then the stored value if there is one, then overrides both with blank or
		/// indeterminate when a FormatFull reports a conflict. That last step also writes an empty
		/// marker into the default.
		/// </summary>
		private void init()
		{
			// Stops cmbApplyTo and tab events from acting while the combos are filled. It is
			// cleared at the end and before the early return on an invalid form.
			_initializing = true;

			// Paired with ResumeLayout on both the early-return path and the normal path.
			this.SuspendLayout();

            if (_valid == false)
			{
				NotValid();
				this.ResumeLayout();
				_initializing = false;
				return;
			}
           
			// Re-shows the editing controls in case an earlier call left the control in not-valid
			// mode.
			SwitchableControls(false);
			panCustom1.SendToBack();
            // Emptied before its List is replaced further down with the bar colours of the current
            // default.
            multiColorPicker1.Clear();

			// The list contents and lbl_ texts must exist before PrepareApplyToCombo and before
			// any SelectedIndex or SelectedItem below is set.
			if (_firstRun)
			{
				InitializeFirstRun();
			}

			if ((_fie & FormattableItemsEnum.SeriesIn) > 0)
			{
				lbl_bars = Tx.Get("LBL_BARS");
			}
			else if ((_fie & FormattableItemsEnum.Lines) > 0)
			{
				lbl_bars = Tx.Get("LBL_LINES");
			}
			else if ((_fie & FormattableItemsEnum.Slices) > 0)
			{
				lbl_bars = Tx.Get("LBL_SLICES");
			}

            // Rebuilding the combo can raise its SelectedIndexChanged event; _initializing keeps
            // that handler from acting on it.
            PrepareApplyToCombo();

		    // Graph mode needs all three of Axis, one of SeriesIn, Lines or Slices, and Reference
		    // among the flags. If no bar flag is set, lbl_bars is missing from the combo and the
		    // test fails.
		    _isFormattingAGraph = (cmbApplyTo.Items.Contains(lbl_axis)
		                          && cmbApplyTo.Items.Contains(lbl_bars)
		                          && cmbApplyTo.Items.Contains(lbl_reference)) ;

		    if (_isFormattingAGraph == false)
		    {
                this.grpCustom.Visible = false;
		    }
		    else
		    {
		        this.grpCustom.Visible = true;
		    }


            if (_formatDefault != null)
            {
                // Clearing to -1 first ensures the next assignment raises SelectedIndexChanged
                // even when the index is unchanged, so the category panels and examples are always
                // rebuilt. A stored category of -1 means the first entry.
                lstCategory.SelectedIndex = -1;
                lstCategory.SelectedIndex = _formatDefault.SelectedCategory != -1 ? _formatDefault.SelectedCategory : 0;
            }

			// Index 0 is the blank entry. The family is chosen only when the list contains it
			// exactly; otherwise the blank stays.
			cmbFontType.SelectedIndex = 0;
			if (_formatDefault.FontFamily != null
				&& cmbFontType.Items.Contains(_formatDefault.FontFamily))
			{
				cmbFontType.SelectedItem = _formatDefault.FontFamily;
			}
			if (_formatDefault is FormatFull && ((FormatFull)_formatDefault).FontFamilyIsConflicted)
			{
                cmbFontType.SelectedIndex = 0;
                _formatDefault.FontFamily = string.Empty;
			}
			
			// Sizes are stored as strings in the combo, so the number is compared through
			// ToString. A size not listed, such as 13, leaves the blank entry.
			cmbFontSize.SelectedIndex = 0;
			if (_formatDefault.FontSize != 0)
			{
                if (cmbFontSize.Items.Contains(_formatDefault.FontSize.ToString()))
                {
                    cmbFontSize.SelectedItem = _formatDefault.FontSize.ToString();
                }
			}
			if (_formatDefault is FormatFull && ((FormatFull)_formatDefault).FontSizeIsConflicted)
			{
                cmbFontSize.SelectedIndex = 0;
                _formatDefault.FontSize = 0;
			}

			// Normally two-state, so a user click toggles only checked and unchecked. A conflicted
			// value switches to three-state and shows the indeterminate mark.
			chkBold.ThreeState = false;
			chkBold.CheckState = CheckState.Unchecked;
			if (_formatDefault.BoldIsNull == false)
			{
				chkBold.CheckState = _formatDefault.Bold;
			}
			if (_formatDefault is FormatFull && ((FormatFull)_formatDefault).BoldIsConflicted)
			{
				chkBold.ThreeState = true;
				chkBold.CheckState = CheckState.Indeterminate;
                _formatDefault.Bold = TriState.Null;
			}

			chkItalic.ThreeState = false;
			chkItalic.CheckState = CheckState.Unchecked;
			if (_formatDefault.ItalicIsNull == false)
			{
				chkItalic.CheckState = _formatDefault.Italic;
			}
			if (_formatDefault is FormatFull && ((FormatFull)_formatDefault).ItalicIsConflicted)
			{
				chkItalic.ThreeState = true;
				chkItalic.CheckState = CheckState.Indeterminate;
                _formatDefault.Italic = TriState.Null;
			}

			chkUnderlined.ThreeState = false;
			chkUnderlined.CheckState = CheckState.Unchecked;
			if (_formatDefault.UnderlinedIsNull == false)
			{
				chkUnderlined.CheckState = _formatDefault.Underlined;
			}
			if (_formatDefault is FormatFull && ((FormatFull)_formatDefault).UnderlinedIsConflicted) 
			{
				chkUnderlined.ThreeState = true;
				chkUnderlined.CheckState = CheckState.Indeterminate;
                _formatDefault.Underlined = TriState.Null;
			}

			// A null colour leaves the picker showing whatever it had from the designer or the
			// previous load.
			if (_formatDefault.FontColorIsNull == false)
			{
				pctFontColor.Color = _formatDefault.FontColor;
			}
			if (_formatDefault is FormatFull && ((FormatFull)_formatDefault).FontColorIsConflicted)
			{
				pctFontColor.DrawConflicted();
				_formatDefault.FontColor = Color.Empty;
			}

			if (_formatDefault.BackColorIsNull == false)
			{
				pctBackColor.Color = _formatDefault.BackColor;
			}
			if (_formatDefault is FormatFull && ((FormatFull)_formatDefault).BackColorIsConflicted)
			{
				pctBackColor.DrawConflicted();
				_formatDefault.BackColor = Color.Empty;
			}

			// A null decimal count shows 0. A conflicted one also shows 0, but stores -1 in the
			// default.
			if (_formatDefault.DecimalsIsNull == false)
			{
				udDecimalPositions.Value = _formatDefault.Decimals;
			}
			else 
			{
				udDecimalPositions.Value = 0;
			}
			if (_formatDefault is FormatFull && ((FormatFull)_formatDefault).DecimalsIsConflicted)
			{
				udDecimalPositions.Value = 0;
                _formatDefault.Decimals = -1;
			}
			
			// Each udScalingFactor.Value write below would otherwise run the stepping handler and
			// rewrite the value.
			_cancelChanged = true;
			if (_formatDefault.ScalingFactorIsNull==false)
			{
				udScalingFactor.Value = _formatDefault.ScalingFactor;
				// The stored factor becomes the baseline for the next step's direction.
				// _scalingFactorActualValue is synced from the loaded value below.
				_scalingLastValue = _formatDefault.ScalingFactor;
			}
			else
			{
				udScalingFactor.Value = 1;
			}
			_scalingLastValue = udScalingFactor.Value;
			// Rounding the base-10 log gives the exponent the spinner steps from. For example,
			// 1000 gives 3, 0.01 gives -2, and 50 gives round(1.699) = 2.
			_scalingFactorActualValue = (int)Math.Round(Math.Log10((double)udScalingFactor.Value));
			_cancelChanged = false;

			// Only top-centre, top-left and top-right map to a named entry; any other alignment
			// leaves the blank entry at index 0.
			cmbAlignment.SelectedIndex = 0;
			if (_formatDefault.Alignment != 0)
			{
				switch (_formatDefault.Alignment)
				{
					case System.Drawing.ContentAlignment.TopCenter:
						cmbAlignment.SelectedItem = Tx.Get("LBL_ALIGNMENT_CENTER");
						break;
					case System.Drawing.ContentAlignment.TopLeft:
						cmbAlignment.SelectedItem = Tx.Get("LBL_ALIGNMENT_LEFT");
						break;
					case System.Drawing.ContentAlignment.TopRight:
						cmbAlignment.SelectedItem = Tx.Get("LBL_ALIGNMENT_RIGHT");
						break;
				}
			}
			if (_formatDefault is FormatFull && ((FormatFull)_formatDefault).AlignmentIsConflicted)
			{
				cmbAlignment.SelectedIndex = 0;
				_formatDefault.Alignment = System.Drawing.ContentAlignment.MiddleCenter;
			}

			if (_formatDefault is FormatFull && ((FormatFull)_formatDefault).PrefixIsConflicted)
			{
                _formatDefault.Prefix = string.Empty;
			}
			txtPrefix.Text = _formatDefault.Prefix;

			if (_formatDefault is FormatFull && ((FormatFull)_formatDefault).SuffixIsConflicted)
			{
				_formatDefault.Suffix = string.Empty;
			}
			txtSuffix.Text = _formatDefault.Suffix;

			// Border colour follows the same null and conflict pattern as the font colours; the
			// marker is Color.Empty.
			if (_formatDefault.Border.ColorIsNull == false)
			{
				pctBorderColor.Color = _formatDefault.Border.Color;
			}
			if (_formatDefault.Border is BorderDataFull && ((BorderDataFull)_formatDefault.Border).ColorIsConflicted)
			{
				pctBorderColor.DrawConflicted();
				_formatDefault.Border.Color = Color.Empty;
			}

			// Widths are matched as strings, for example 2 becomes "2", against the items "0" to
			// "6". Top is set before the other sides. If chkUseSame is still checked from an
			// earlier load, cmbTop's handler copies top to every side, and the following lines
			// then overwrite them with their own values.
			cmbTop.SelectedIndex = 0;
			cmbBottom.SelectedIndex = 0;
			cmbLeft.SelectedIndex = 0;
			cmbRight.SelectedIndex = 0;
			cmbTop.SelectedItem = _formatDefault.Border.Top.ToString();
			if (_formatDefault.Border is BorderDataFull && ((BorderDataFull)_formatDefault.Border).TopIsConflicted)
			{
				cmbTop.SelectedIndex = 0;
				_formatDefault.Border.Top = -1;
			}
			cmbBottom.SelectedItem = _formatDefault.Border.Bottom.ToString();
			if (_formatDefault.Border is BorderDataFull && ((BorderDataFull)_formatDefault.Border).BottomIsConflicted)
			{
				cmbBottom.SelectedIndex = 0;
				_formatDefault.Border.Bottom = -1;
			}
			cmbLeft.SelectedItem = _formatDefault.Border.Left.ToString();
			if (_formatDefault.Border is BorderDataFull && ((BorderDataFull)_formatDefault.Border).LeftIsConflicted)
			{
				cmbLeft.SelectedIndex = 0;
				_formatDefault.Border.Left = -1;
			}
			cmbRight.SelectedItem = _formatDefault.Border.Right.ToString();
			if (_formatDefault.Border is BorderDataFull && ((BorderDataFull)_formatDefault.Border).RightIsConflicted)
			{
				cmbRight.SelectedIndex = 0;
				_formatDefault.Border.Right = -1;
			}

			// A style is selected only when it is present; a conflicted top style shows index 0
			// and stores DashStyle.Custom in the default.
			if (_formatDefault.Border.TopStyleIsNull == false)
			{
				bcmbTop.SelectedItem = _formatDefault.Border.TopStyle;
			}
			if (_formatDefault.Border is BorderDataFull && ((BorderDataFull)_formatDefault.Border).TopStyleIsConflicted)
			{
				bcmbTop.SelectedIndex = 0;
				_formatDefault.Border.TopStyle = DashStyle.Custom;
			}
			
			if (_formatDefault.Border.BottomStyleIsNull == false)
			{
				bcmbBottom.SelectedItem = _formatDefault.Border.BottomStyle;
			}
			
			if (_formatDefault.Border.LeftStyleIsNull == false)
			{
				bcmbLeft.SelectedItem = _formatDefault.Border.LeftStyle;
			}
			
			if (_formatDefault.Border.RightStyleIsNull == false)
			{
				bcmbRight.SelectedItem = _formatDefault.Border.RightStyle;
			}

			// chkUseSame is set after the widths and styles. Checking it runs
			// chkUseSame_CheckedChanged, which copies the top width and style onto the other three
			// sides and disables their controls.
			chkThousandSeparator.Checked = _formatDefault.ThousandSeparator;
			chkUseSame.Checked = _formatDefault.Border.UseSame;

			// The zero and negative checkboxes are three-state from the designer and take the
			// stored values directly, without null checks.
			chkBoldZero.CheckState = _formatDefault.Zeros.Bold;
			chkItalicZero.CheckState = _formatDefault.Zeros.Italic;
			chkUnderlineZero.CheckState = _formatDefault.Zeros.Underlined;
			if (_formatDefault.Zeros.FontColorIsNull == false)
			{
				pckColorZero.Color = _formatDefault.Zeros.FontColor;
			}
			if (_formatDefault.Zeros.BackColorIsNull == false)
			{
				pckBackColorZero.Color = _formatDefault.Zeros.BackColor;
			}
			txtPrefixZero.Text = _formatDefault.Zeros.Prefix;
			txtSuffixZero.Text = _formatDefault.Zeros.Suffix;

			chkBoldNegative.CheckState = _formatDefault.Negatives.Bold;
			chkItalicNegative.CheckState = _formatDefault.Negatives.Italic;
			chkUnderlineNegative.CheckState = _formatDefault.Negatives.Underlined;
			if (_formatDefault.Negatives.FontColorIsNull == false)
			{
				pckColorNegative.Color = _formatDefault.Negatives.FontColor;
			}
			if (_formatDefault.Negatives.BackColorIsNull == false)
			{
				pckBackColorNegative.Color = _formatDefault.Negatives.BackColor;
			}
			txtPrefixNegative.Text = _formatDefault.Negatives.Prefix;
			txtSuffixNegative.Text = _formatDefault.Negatives.Suffix;

			pckMissing.Color = _formatDefault.MissingColor;

			// A null scale shows 1. A null max value leaves the box with whatever text it already
			// held.
			if (_formatDefault.ScaleIsNull == false)
			{
				txtScale.Text = _formatDefault.Scale.ToString();
			}
			else
			{
				txtScale.Text = Convert.ToString(1);
			}

            if (_formatDefault.MaxValueIsNull == false)
            {
                txtMaxValue.Text = _formatDefault.MaxValue.ToString();
            }

            // The picker receives a new ListDictionary instance filled with the default's entries,
            // not the BarColors dictionary itself.
            System.Collections.Specialized.ListDictionary logos = new System.Collections.Specialized.ListDictionary();
            foreach (object k in _formatDefault.BarColors.Keys)
            {
                logos.Add(k, _formatDefault.BarColors[k]);
            }
            multiColorPicker1.List = logos;
            chkShowNumbers.Checked = _formatDefault.ShowNumbersOnBars;
            // Defaults to index 1 (vertical). The switch follows the item order added in
            // InitializeFirstRun and the reverse mapping in SaveValues; the three must stay in
            // step.
            cmbType.SelectedIndex = 1;
            if (_formatDefault.ChartTypeIsNull == false)
            {
                switch (_formatDefault.ChartType)
                {
                    case ChartType.HorizontalWithDodge:
                        cmbType.SelectedIndex = 0;
                        break;
                    case ChartType.Vertical:
                        cmbType.SelectedIndex = 1;
                        break;
                    case ChartType.HorizontalWithStack:
                        cmbType.SelectedIndex = 2;
                        break;
                    case ChartType.VerticalWithStack:
                        cmbType.SelectedIndex = 3;
                            break;
                    case ChartType.LineWithoutCap:
                        cmbType.SelectedIndex = 4;
                        break;
                    case ChartType.Pie:
                        cmbType.SelectedIndex = 5;
                        break;
                }
            }

            // Columns is the default; rows are chosen only when a stored SeriesIn equals Axe.Row.
            rdoColumns.Checked = true;
            if (_formatDefault.SeriesInIsNull == false)
            {
                if (_formatDefault.SeriesIn == Axe.Row)
                {
                    rdoRows.Checked = true;
                }
            }

			// Tabs are rebuilt while _initializing is still true, so the tab-change handler does
			// not overwrite the remembered tab index.
			this.ResumeLayout();
            HideAccordingly();
            _initializing = false;

			// Later init calls skip list population and reuse the filled combos.
			_firstRun = false;

			this.Invalidate();
		}

        /// <summary>
        /// Adds one entry per flag present in a fixed order, then preselects the selection entry,
        /// or else the all entry. Without either, nothing is selected.
        /// </summary>
        private void PrepareApplyToCombo()
        {
            cmbApplyTo.Items.Clear();

            if ((_fie & FormattableItemsEnum.ColumnHeader) > 0)
            {
                cmbApplyTo.Items.Add(lbl_column_header);
            }
            if ((_fie & FormattableItemsEnum.Content) > 0)
            {
                cmbApplyTo.Items.Add(lbl_content);
            }
            if ((_fie & FormattableItemsEnum.RowHeader) > 0)
            {
                cmbApplyTo.Items.Add(lbl_row_header);
            }
            if ((_fie & FormattableItemsEnum.Selection) > 0)
            {
                cmbApplyTo.Items.Add(lbl_selection);
            }
            if ((_fie & FormattableItemsEnum.Axis) > 0)
            {
                cmbApplyTo.Items.Add(lbl_axis);
            }
            // Added once even when several of the three flags are set, because they share one
            // label.
            if ((_fie & FormattableItemsEnum.SeriesIn) > 0 
                || (_fie & FormattableItemsEnum.Lines) > 0
                || (_fie & FormattableItemsEnum.Slices) > 0)
            {
                cmbApplyTo.Items.Add(lbl_bars);
            }
            if ((_fie & FormattableItemsEnum.Reference) > 0)
            {
                cmbApplyTo.Items.Add(lbl_reference);
            }
            if ((_fie & FormattableItemsEnum.All) > 0)
            { 
                cmbApplyTo.Items.Add(lbl_all);
            }
            
            if (cmbApplyTo.Items.Contains(lbl_selection))
            {
                cmbApplyTo.SelectedItem = lbl_selection;
            }
            else if (cmbApplyTo.Items.Contains(lbl_all))
            {
                cmbApplyTo.SelectedItem = lbl_all;
            }
        }

		/// <summary>
		/// Fills the lists and label texts once. The category order Number, Currency, Percentage,
		/// Custom matters because SaveValues stores the selected index as SelectedCategory and init
		/// restores by that index.
		/// </summary>
		private void InitializeFirstRun()
		{
			lstCategory.Items.Clear();
			lstCategory.Items.Add(Tx.Get("LBL_NUMBER"));
			lstCategory.Items.Add(Tx.Get("LBL_CURRENCY"));
			lstCategory.Items.Add(Tx.Get("LBL_PERCENTAGE"));
			lstCategory.Items.Add(Tx.Get("LBL_CUSTOM"));

			lbl_all = Tx.Get("LBL_ALL");
			lbl_column_header = Tx.Get("LBL_COLUMN_HEADER");
			lbl_content = Tx.Get("LBL_CONTENT");
			lbl_row_header = Tx.Get("LBL_ROW_HEADER");
			lbl_selection = Tx.Get("LBL_SELECTION");
			lbl_axis = Tx.Get("LBL_AXIS");
			lbl_reference = Tx.Get("LBL_REFERENCE");
			lbl_series = Tx.Get("LBL_SERIES");
			// The series tab takes its caption from this text.
			tabGraph.Text = lbl_series;

            // Runs after the combos are filled and before the border-style combos are populated.
            ReplaceTags();

            bcmbBottom.Populate(true);
            bcmbTop.Populate(true);
            bcmbLeft.Populate(true);
            bcmbRight.Populate(true);

			// The blank first entry is the no-value or conflicted choice. SaveValues falls back to
			// _formatDefault when it is selected.
			cmbFontType.Items.Clear();
			cmbFontType.Items.Add("");
			cmbFontType.Populate(false);

			// Sizes are kept as strings; SaveValues turns the chosen one back into an int with
			// Convert.ToInt32.
			cmbFontSize.Items.Clear();
			cmbFontSize.Items.Add("");
			cmbFontSize.Items.Add("4");
			cmbFontSize.Items.Add("5");
			cmbFontSize.Items.Add("6");
			cmbFontSize.Items.Add("7");
			cmbFontSize.Items.Add("8");
			cmbFontSize.Items.Add("9");
			cmbFontSize.Items.Add("10");
			cmbFontSize.Items.Add("11");
			cmbFontSize.Items.Add("12");
			cmbFontSize.Items.Add("14");
			cmbFontSize.Items.Add("16");
			cmbFontSize.Items.Add("18");
			cmbFontSize.Items.Add("20");
			cmbFontSize.Items.Add("22");
			cmbFontSize.Items.Add("24");
			cmbFontSize.Items.Add("26");
			cmbFontSize.Items.Add("28");
			cmbFontSize.Items.Add("32");
			cmbFontSize.Items.Add("36");
			cmbFontSize.Items.Add("48");
			cmbFontSize.Items.Add("72");

			// The alignment texts added here are the same Tx.Get results that init selects and
			// SaveValues compares against.
			cmbAlignment.Items.Clear();
			cmbAlignment.Items.Add("");
			cmbAlignment.Items.Add(Tx.Get("LBL_ALIGNMENT_CENTER"));
			cmbAlignment.Items.Add(Tx.Get("LBL_ALIGNMENT_LEFT"));
			cmbAlignment.Items.Add(Tx.Get("LBL_ALIGNMENT_RIGHT"));

            // Indices 0 to 5 here are the chart-type indices used by init and SaveValues.
            cmbType.Items.Clear();
            cmbType.Items.Add(Tx.Get("LBL_HORIZONTAL_BARS"));
            cmbType.Items.Add(Tx.Get("LBL_VERTICAL_BARS"));
            cmbType.Items.Add(Tx.Get("LBL_STACK_HORIZONTAL_BARS"));
            cmbType.Items.Add(Tx.Get("LBL_STACK_VERTICAL_BARS"));
            cmbType.Items.Add(Tx.Get("LBL_LINES"));
            cmbType.Items.Add(Tx.Get("LBL_PIE"));
		}

		#region Dispose
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
        private void InitializeComponent()
        {
            this.panPanelInferior = new Ixnetra.News.Windows.Forms.nPanelBordered();
            this.btnApply = new Ixnetra.News.Windows.Forms.nButton();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.tabControl1 = new Ixnetra.News.Windows.Forms.nTabControl();
            this.tabNumber = new System.Windows.Forms.TabPage();
            this.panMisc = new System.Windows.Forms.Panel();
            this.label19 = new System.Windows.Forms.Label();
            this.udScalingFactor = new System.Windows.Forms.NumericUpDown();
            this.label4 = new System.Windows.Forms.Label();
            this.txtPrefix = new System.Windows.Forms.TextBox();
            this.label17 = new System.Windows.Forms.Label();
            this.txtSuffix = new System.Windows.Forms.TextBox();
            this.panNegativeNumbers = new System.Windows.Forms.Panel();
            this.label20 = new System.Windows.Forms.Label();
            this.lstvExamples = new System.Windows.Forms.ListView();
            this.label2 = new Ixnetra.News.Windows.Forms.nGroupBox();
            this.grpCustom = new Ixnetra.News.Windows.Forms.nGroupBox();
            this.panCustom1 = new System.Windows.Forms.Panel();
            this.txtMaxValue = new System.Windows.Forms.TextBox();
            this.label23 = new System.Windows.Forms.Label();
            this.txtScale = new System.Windows.Forms.TextBox();
            this.label35 = new System.Windows.Forms.Label();
            this.panCustom = new System.Windows.Forms.Panel();
            this.pckMissing = new Ixnetra.UI.Controls.ColorPicker();
            this.label1 = new System.Windows.Forms.Label();
            this.label18 = new System.Windows.Forms.Label();
            this.label14 = new System.Windows.Forms.Label();
            this.txtSuffixNegative = new System.Windows.Forms.TextBox();
            this.txtSuffixZero = new System.Windows.Forms.TextBox();
            this.txtPrefixNegative = new System.Windows.Forms.TextBox();
            this.txtPrefixZero = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.chkUnderlineNegative = new System.Windows.Forms.CheckBox();
            this.chkUnderlineZero = new System.Windows.Forms.CheckBox();
            this.chkItalicNegative = new System.Windows.Forms.CheckBox();
            this.chkItalicZero = new System.Windows.Forms.CheckBox();
            this.chkBoldNegative = new System.Windows.Forms.CheckBox();
            this.chkBoldZero = new System.Windows.Forms.CheckBox();
            this.label13 = new System.Windows.Forms.Label();
            this.label12 = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.pckBackColorNegative = new Ixnetra.UI.Controls.ColorPicker();
            this.label10 = new System.Windows.Forms.Label();
            this.pckBackColorZero = new Ixnetra.UI.Controls.ColorPicker();
            this.pckColorNegative = new Ixnetra.UI.Controls.ColorPicker();
            this.pckColorZero = new Ixnetra.UI.Controls.ColorPicker();
            this.label9 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.lstCategory = new System.Windows.Forms.ListBox();
            this.udDecimalPositions = new System.Windows.Forms.NumericUpDown();
            this.label6 = new System.Windows.Forms.Label();
            this.panSymbol = new System.Windows.Forms.Panel();
            this.cmbSymbol = new System.Windows.Forms.ComboBox();
            this.label15 = new System.Windows.Forms.Label();
            this.panThousandSeparator = new System.Windows.Forms.Panel();
            this.chkThousandSeparator = new System.Windows.Forms.CheckBox();
            this.tabFont = new System.Windows.Forms.TabPage();
            this.grpCell = new Ixnetra.News.Windows.Forms.nGroupBox();
            this.cmbAlignment = new System.Windows.Forms.ComboBox();
            this.label3 = new System.Windows.Forms.Label();
            this.groupBox4 = new Ixnetra.News.Windows.Forms.nGroupBox();
            this.pctBackColor = new Ixnetra.UI.Controls.ColorPicker();
            this.pctFontColor = new Ixnetra.UI.Controls.ColorPicker();
            this.lblBackColor = new System.Windows.Forms.Label();
            this.lblFontColor = new System.Windows.Forms.Label();
            this.groupBox3 = new Ixnetra.News.Windows.Forms.nGroupBox();
            this.cmbFontType = new Ixnetra.UI.Controls.FontComboBox();
            this.chkItalic = new System.Windows.Forms.CheckBox();
            this.chkUnderlined = new System.Windows.Forms.CheckBox();
            this.chkBold = new System.Windows.Forms.CheckBox();
            this.lblFontStyle = new System.Windows.Forms.Label();
            this.cmbFontSize = new System.Windows.Forms.ComboBox();
            this.lblFontSize = new System.Windows.Forms.Label();
            this.lblFontType = new System.Windows.Forms.Label();
            this.tabBorder = new System.Windows.Forms.TabPage();
            this.label33 = new System.Windows.Forms.Label();
            this.label34 = new System.Windows.Forms.Label();
            this.label31 = new System.Windows.Forms.Label();
            this.label32 = new System.Windows.Forms.Label();
            this.label29 = new System.Windows.Forms.Label();
            this.label30 = new System.Windows.Forms.Label();
            this.label28 = new System.Windows.Forms.Label();
            this.label27 = new System.Windows.Forms.Label();
            this.bcmbRight = new Ixnetra.UI.Controls.BorderComboBox();
            this.bcmbLeft = new Ixnetra.UI.Controls.BorderComboBox();
            this.bcmbBottom = new Ixnetra.UI.Controls.BorderComboBox();
            this.bcmbTop = new Ixnetra.UI.Controls.BorderComboBox();
            this.pctBorderColor = new Ixnetra.UI.Controls.ColorPicker();
            this.chkUseSame = new System.Windows.Forms.CheckBox();
            this.cmbRight = new System.Windows.Forms.ComboBox();
            this.lblRight = new System.Windows.Forms.Label();
            this.cmbTop = new System.Windows.Forms.ComboBox();
            this.lblTop = new System.Windows.Forms.Label();
            this.cmbBottom = new System.Windows.Forms.ComboBox();
            this.lblBottom = new System.Windows.Forms.Label();
            this.cmbLeft = new System.Windows.Forms.ComboBox();
            this.lblLeft = new System.Windows.Forms.Label();
            this.lblColor = new System.Windows.Forms.Label();
            this.tabGraph = new System.Windows.Forms.TabPage();
            this.label22 = new System.Windows.Forms.Label();
            this.rdoColumns = new System.Windows.Forms.RadioButton();
            this.rdoRows = new System.Windows.Forms.RadioButton();
            this.label21 = new System.Windows.Forms.Label();
            this.label16 = new System.Windows.Forms.Label();
            this.cmbType = new System.Windows.Forms.ComboBox();
            this.multiColorPicker1 = new Ixnetra.UI.Controls.MultiColorPicker();
            this.chkShowNumbers = new System.Windows.Forms.CheckBox();
            this.cmbApplyTo = new System.Windows.Forms.ComboBox();
            this.lblApplyTo = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.lblNotValid = new System.Windows.Forms.Label();
            this.panPanelInferior.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabNumber.SuspendLayout();
            this.panMisc.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.udScalingFactor)).BeginInit();
            this.panNegativeNumbers.SuspendLayout();
            this.grpCustom.SuspendLayout();
            this.panCustom1.SuspendLayout();
            this.panCustom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.udDecimalPositions)).BeginInit();
            this.panSymbol.SuspendLayout();
            this.panThousandSeparator.SuspendLayout();
            this.tabFont.SuspendLayout();
            this.grpCell.SuspendLayout();
            this.groupBox4.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.tabBorder.SuspendLayout();
            this.tabGraph.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panPanelInferior
            // 
            this.panPanelInferior.BackColor = System.Drawing.Color.White;
            this.panPanelInferior.BottomBorder = false;
            this.panPanelInferior.BottomBorderColor = System.Drawing.Color.Empty;
            this.panPanelInferior.Controls.Add(this.btnApply);
            this.panPanelInferior.Controls.Add(this.btnOK);
            this.panPanelInferior.Controls.Add(this.btnCancel);
            this.panPanelInferior.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panPanelInferior.DockPadding.Top = 3;
            this.panPanelInferior.LeftBorder = false;
            this.panPanelInferior.LeftBorderColor = System.Drawing.Color.White;
            this.panPanelInferior.Location = new System.Drawing.Point(0, 398);
            this.panPanelInferior.Name = "panPanelInferior";
            this.panPanelInferior.RightBorder = false;
            this.panPanelInferior.RightBorderColor = System.Drawing.Color.Empty;
            this.panPanelInferior.Size = new System.Drawing.Size(248, 34);
            this.panPanelInferior.TabIndex = 3;
            this.panPanelInferior.TopBorder = false;
            this.panPanelInferior.TopBorderColor = System.Drawing.Color.Empty;
            // 
            // btnApply
            // 
            this.btnApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnApply.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.btnApply.Image = null;
            this.btnApply.Location = new System.Drawing.Point(168, 6);
            this.btnApply.Name = "btnApply";
            this.btnApply.Pushed = false;
            this.btnApply.Size = new System.Drawing.Size(72, 21);
            this.btnApply.TabIndex = 11;
            this.btnApply.Text = "CMD_APPLY";
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(145, 5);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(72, 22);
            this.btnOK.TabIndex = 10;
            this.btnOK.Text = "CMD_OK";
            this.btnOK.Visible = false;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(225, 5);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(72, 22);
            this.btnCancel.TabIndex = 7;
            this.btnCancel.Text = "CMD_CANCEL";
            this.btnCancel.Visible = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // tabControl1
            // 
            this.tabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
            this.tabControl1.Controls.Add(this.tabNumber);
            this.tabControl1.Controls.Add(this.tabFont);
            this.tabControl1.Controls.Add(this.tabBorder);
            this.tabControl1.Controls.Add(this.tabGraph);
            this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl1.Location = new System.Drawing.Point(0, 24);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(248, 374);
            this.tabControl1.TabIndex = 7;
            this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
            // 
            // tabNumber
            // 
            this.tabNumber.AutoScroll = true;
            this.tabNumber.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.tabNumber.Controls.Add(this.panMisc);
            this.tabNumber.Controls.Add(this.panNegativeNumbers);
            this.tabNumber.Controls.Add(this.label2);
            this.tabNumber.Controls.Add(this.grpCustom);
            this.tabNumber.Controls.Add(this.lstCategory);
            this.tabNumber.Controls.Add(this.udDecimalPositions);
            this.tabNumber.Controls.Add(this.label6);
            this.tabNumber.Controls.Add(this.panSymbol);
            this.tabNumber.Controls.Add(this.panThousandSeparator);
            this.tabNumber.DockPadding.All = 10;
            this.tabNumber.Location = new System.Drawing.Point(4, 25);
            this.tabNumber.Name = "tabNumber";
            this.tabNumber.Size = new System.Drawing.Size(240, 345);
            this.tabNumber.TabIndex = 3;
            this.tabNumber.Text = "LBL_NUMBER";
            // 
            // panMisc
            // 
            this.panMisc.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panMisc.Controls.Add(this.label19);
            this.panMisc.Controls.Add(this.udScalingFactor);
            this.panMisc.Controls.Add(this.label4);
            this.panMisc.Controls.Add(this.txtPrefix);
            this.panMisc.Controls.Add(this.label17);
            this.panMisc.Controls.Add(this.txtSuffix);
            this.panMisc.Location = new System.Drawing.Point(104, 80);
            this.panMisc.Name = "panMisc";
            this.panMisc.Size = new System.Drawing.Size(138, 88);
            this.panMisc.TabIndex = 2;
            // 
            // label19
            // 
            this.label19.Location = new System.Drawing.Point(40, 50);
            this.label19.Name = "label19";
            this.label19.Size = new System.Drawing.Size(16, 16);
            this.label19.TabIndex = 24;
            this.label19.Text = "#";
            this.label19.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // udScalingFactor
            // 
            this.udScalingFactor.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.udScalingFactor.Increment = new decimal(new int[] {
                                                                       1,
                                                                       0,
                                                                       0,
                                                                       458752});
            this.udScalingFactor.Location = new System.Drawing.Point(72, 8);
            this.udScalingFactor.Maximum = new System.Decimal(new int[] {
                                                                            100000,
                                                                            0,
                                                                            0,
                                                                            0});
            this.udScalingFactor.Minimum = new decimal(new int[] {
                                                                     1,
                                                                     0,
                                                                     0,
                                                                     393216});
            this.udScalingFactor.Name = "udScalingFactor";
            this.udScalingFactor.Size = new System.Drawing.Size(66, 21);
            this.udScalingFactor.TabIndex = 14;
            this.udScalingFactor.Value = new decimal(new int[] {
                                                                   1,
                                                                   0,
                                                                   0,
                                                                   0});
            this.udScalingFactor.ValueChanged += new System.EventHandler(this.udScalingFactor_ValueChanged);
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(8, 8);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(128, 16);
            this.label4.TabIndex = 10;
            this.label4.Text = "LBL_SCALING_FACTOR:";
            // 
            // txtPrefix
            // 
            this.txtPrefix.Location = new System.Drawing.Point(16, 48);
            this.txtPrefix.Name = "txtPrefix";
            this.txtPrefix.Size = new System.Drawing.Size(24, 21);
            this.txtPrefix.TabIndex = 18;
            this.txtPrefix.Text = "";
            // 
            // label17
            // 
            this.label17.Location = new System.Drawing.Point(8, 32);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(96, 16);
            this.label17.TabIndex = 17;
            this.label17.Text = "LBL_PREFIX_SUFIX:";
            // 
            // txtSuffix
            // 
            this.txtSuffix.Location = new System.Drawing.Point(56, 48);
            this.txtSuffix.Name = "txtSuffix";
            this.txtSuffix.Size = new System.Drawing.Size(24, 21);
            this.txtSuffix.TabIndex = 21;
            this.txtSuffix.Text = "";
            // 
            // panNegativeNumbers
            // 
            this.panNegativeNumbers.Controls.Add(this.label20);
            this.panNegativeNumbers.Controls.Add(this.lstvExamples);
            this.panNegativeNumbers.Location = new System.Drawing.Point(104, 80);
            this.panNegativeNumbers.Name = "panNegativeNumbers";
            this.panNegativeNumbers.Size = new System.Drawing.Size(128, 104);
            this.panNegativeNumbers.TabIndex = 11;
            // 
            // label20
            // 
            this.label20.Location = new System.Drawing.Point(8, 2);
            this.label20.Name = "label20";
            this.label20.Size = new System.Drawing.Size(152, 16);
            this.label20.TabIndex = 14;
            this.label20.Text = "LBL_NEGATIVE_NUMBERS:";
            // 
            // lstvExamples
            // 
            this.lstvExamples.AutoArrange = false;
            this.lstvExamples.FullRowSelect = true;
            this.lstvExamples.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lstvExamples.HideSelection = false;
            this.lstvExamples.LabelWrap = false;
            this.lstvExamples.Location = new System.Drawing.Point(8, 18);
            this.lstvExamples.MultiSelect = false;
            this.lstvExamples.Name = "lstvExamples";
            this.lstvExamples.Size = new System.Drawing.Size(120, 81);
            this.lstvExamples.TabIndex = 13;
            this.lstvExamples.View = System.Windows.Forms.View.List;
            this.lstvExamples.SelectedIndexChanged += new System.EventHandler(this.lstvExamples_SelectedIndexChanged);
            // 
            // label2
            // 
            this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.label2.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
            this.label2.Location = new System.Drawing.Point(8, 8);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(234, 16);
            this.label2.TabIndex = 13;
            this.label2.Text = "LBL_CATEGORY";
            // 
            // grpCustom
            // 
            this.grpCustom.Controls.Add(this.panCustom1);
            this.grpCustom.Controls.Add(this.panCustom);
            this.grpCustom.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
            this.grpCustom.Location = new System.Drawing.Point(8, 168);
            this.grpCustom.Name = "grpCustom";
            this.grpCustom.Size = new System.Drawing.Size(224, 176);
            this.grpCustom.TabIndex = 12;
            this.grpCustom.Text = "LBL_CUSTOM";
            // 
            // panCustom1
            // 
            this.panCustom1.Controls.Add(this.txtMaxValue);
            this.panCustom1.Controls.Add(this.label23);
            this.panCustom1.Controls.Add(this.txtScale);
            this.panCustom1.Controls.Add(this.label35);
            this.panCustom1.Location = new System.Drawing.Point(8, 16);
            this.panCustom1.Name = "panCustom1";
            this.panCustom1.Size = new System.Drawing.Size(128, 64);
            this.panCustom1.TabIndex = 7;
            // 
            // txtMaxValue
            // 
            this.txtMaxValue.Location = new System.Drawing.Point(72, 32);
            this.txtMaxValue.MaxLength = 18;
            this.txtMaxValue.Name = "txtMaxValue";
            this.txtMaxValue.Size = new System.Drawing.Size(48, 21);
            this.txtMaxValue.TabIndex = 3;
            this.txtMaxValue.Text = "";
            // 
            // label23
            // 
            this.label23.Location = new System.Drawing.Point(8, 32);
            this.label23.Name = "label23";
            this.label23.Size = new System.Drawing.Size(64, 16);
            this.label23.TabIndex = 2;
            this.label23.Text = "LBL_MAX_VALUE:";
            // 
            // txtScale
            // 
            this.txtScale.Location = new System.Drawing.Point(72, 8);
            this.txtScale.MaxLength = 8;
            this.txtScale.Name = "txtScale";
            this.txtScale.Size = new System.Drawing.Size(48, 21);
            this.txtScale.TabIndex = 1;
            this.txtScale.Text = "";
            // 
            // label35
            // 
            this.label35.Location = new System.Drawing.Point(8, 8);
            this.label35.Name = "label35";
            this.label35.Size = new System.Drawing.Size(64, 16);
            this.label35.TabIndex = 0;
            this.label35.Text = "LBL_SCALE:";
            // 
            // panCustom
            // 
            this.panCustom.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panCustom.Controls.Add(this.pckMissing);
            this.panCustom.Controls.Add(this.label1);
            this.panCustom.Controls.Add(this.label18);
            this.panCustom.Controls.Add(this.label14);
            this.panCustom.Controls.Add(this.txtSuffixNegative);
            this.panCustom.Controls.Add(this.txtSuffixZero);
            this.panCustom.Controls.Add(this.txtPrefixNegative);
            this.panCustom.Controls.Add(this.txtPrefixZero);
            this.panCustom.Controls.Add(this.label5);
            this.panCustom.Controls.Add(this.chkUnderlineNegative);
            this.panCustom.Controls.Add(this.chkUnderlineZero);
            this.panCustom.Controls.Add(this.chkItalicNegative);
            this.panCustom.Controls.Add(this.chkItalicZero);
            this.panCustom.Controls.Add(this.chkBoldNegative);
            this.panCustom.Controls.Add(this.chkBoldZero);
            this.panCustom.Controls.Add(this.label13);
            this.panCustom.Controls.Add(this.label12);
            this.panCustom.Controls.Add(this.label11);
            this.panCustom.Controls.Add(this.pckBackColorNegative);
            this.panCustom.Controls.Add(this.label10);
            this.panCustom.Controls.Add(this.pckBackColorZero);
            this.panCustom.Controls.Add(this.pckColorNegative);
            this.panCustom.Controls.Add(this.pckColorZero);
            this.panCustom.Controls.Add(this.label9);
            this.panCustom.Controls.Add(this.label8);
            this.panCustom.Controls.Add(this.label7);
            this.panCustom.Location = new System.Drawing.Point(9, 16);
            this.panCustom.Name = "panCustom";
            this.panCustom.Size = new System.Drawing.Size(215, 136);
            this.panCustom.TabIndex = 6;
            // 
            // pckMissing
            // 
            this.pckMissing.Color = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.pckMissing.Location = new System.Drawing.Point(88, 120);
            this.pckMissing.Name = "pckMissing";
            this.pckMissing.Size = new System.Drawing.Size(32, 16);
            this.pckMissing.TabIndex = 74;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(0, 120);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(88, 16);
            this.label1.TabIndex = 73;
            this.label1.Text = "LBL_MISSING:";
            // 
            // label18
            // 
            this.label18.Location = new System.Drawing.Point(98, 98);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(8, 24);
            this.label18.TabIndex = 72;
            this.label18.Text = "#";
            this.label18.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // label14
            // 
            this.label14.Location = new System.Drawing.Point(176, 96);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(8, 24);
            this.label14.TabIndex = 71;
            this.label14.Text = "#";
            this.label14.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // txtSuffixNegative
            // 
            this.txtSuffixNegative.Location = new System.Drawing.Point(184, 96);
            this.txtSuffixNegative.Name = "txtSuffixNegative";
            this.txtSuffixNegative.Size = new System.Drawing.Size(24, 21);
            this.txtSuffixNegative.TabIndex = 70;
            this.txtSuffixNegative.Text = "";
            // 
            // txtSuffixZero
            // 
            this.txtSuffixZero.Location = new System.Drawing.Point(106, 96);
            this.txtSuffixZero.Name = "txtSuffixZero";
            this.txtSuffixZero.Size = new System.Drawing.Size(24, 21);
            this.txtSuffixZero.TabIndex = 69;
            this.txtSuffixZero.Text = "";
            // 
            // txtPrefixNegative
            // 
            this.txtPrefixNegative.Location = new System.Drawing.Point(152, 96);
            this.txtPrefixNegative.Name = "txtPrefixNegative";
            this.txtPrefixNegative.Size = new System.Drawing.Size(24, 21);
            this.txtPrefixNegative.TabIndex = 68;
            this.txtPrefixNegative.Text = "";
            // 
            // txtPrefixZero
            // 
            this.txtPrefixZero.Location = new System.Drawing.Point(74, 96);
            this.txtPrefixZero.Name = "txtPrefixZero";
            this.txtPrefixZero.Size = new System.Drawing.Size(24, 21);
            this.txtPrefixZero.TabIndex = 67;
            this.txtPrefixZero.Text = "";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(0, 96);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(80, 16);
            this.label5.TabIndex = 66;
            this.label5.Text = "LBL_PREFIX_SUFIX:";
            // 
            // chkUnderlineNegative
            // 
            this.chkUnderlineNegative.Checked = true;
            this.chkUnderlineNegative.CheckState = System.Windows.Forms.CheckState.Indeterminate;
            this.chkUnderlineNegative.Location = new System.Drawing.Point(168, 80);
            this.chkUnderlineNegative.Name = "chkUnderlineNegative";
            this.chkUnderlineNegative.Size = new System.Drawing.Size(16, 16);
            this.chkUnderlineNegative.TabIndex = 65;
            this.chkUnderlineNegative.ThreeState = true;
            // 
            // chkUnderlineZero
            // 
            this.chkUnderlineZero.Checked = true;
            this.chkUnderlineZero.CheckState = System.Windows.Forms.CheckState.Indeterminate;
            this.chkUnderlineZero.Location = new System.Drawing.Point(96, 80);
            this.chkUnderlineZero.Name = "chkUnderlineZero";
            this.chkUnderlineZero.Size = new System.Drawing.Size(16, 16);
            this.chkUnderlineZero.TabIndex = 64;
            this.chkUnderlineZero.ThreeState = true;
            // 
            // chkItalicNegative
            // 
            this.chkItalicNegative.Checked = true;
            this.chkItalicNegative.CheckState = System.Windows.Forms.CheckState.Indeterminate;
            this.chkItalicNegative.Location = new System.Drawing.Point(168, 64);
            this.chkItalicNegative.Name = "chkItalicNegative";
            this.chkItalicNegative.Size = new System.Drawing.Size(16, 16);
            this.chkItalicNegative.TabIndex = 63;
            this.chkItalicNegative.ThreeState = true;
            // 
            // chkItalicZero
            // 
            this.chkItalicZero.Checked = true;
            this.chkItalicZero.CheckState = System.Windows.Forms.CheckState.Indeterminate;
            this.chkItalicZero.Location = new System.Drawing.Point(96, 64);
            this.chkItalicZero.Name = "chkItalicZero";
            this.chkItalicZero.Size = new System.Drawing.Size(16, 16);
            this.chkItalicZero.TabIndex = 62;
            this.chkItalicZero.ThreeState = true;
            // 
            // chkBoldNegative
            // 
            this.chkBoldNegative.Checked = true;
            this.chkBoldNegative.CheckState = System.Windows.Forms.CheckState.Indeterminate;
            this.chkBoldNegative.Location = new System.Drawing.Point(168, 48);
            this.chkBoldNegative.Name = "chkBoldNegative";
            this.chkBoldNegative.Size = new System.Drawing.Size(16, 16);
            this.chkBoldNegative.TabIndex = 61;
            this.chkBoldNegative.ThreeState = true;
            // 
            // chkBoldZero
            // 
            this.chkBoldZero.Checked = true;
            this.chkBoldZero.CheckState = System.Windows.Forms.CheckState.Indeterminate;
            this.chkBoldZero.Location = new System.Drawing.Point(96, 48);
            this.chkBoldZero.Name = "chkBoldZero";
            this.chkBoldZero.Size = new System.Drawing.Size(16, 16);
            this.chkBoldZero.TabIndex = 60;
            this.chkBoldZero.ThreeState = true;
            // 
            // label13
            // 
            this.label13.Location = new System.Drawing.Point(0, 80);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(80, 16);
            this.label13.TabIndex = 59;
            this.label13.Text = "LBL_UNDERLINED:";
            // 
            // label12
            // 
            this.label12.Location = new System.Drawing.Point(0, 64);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(80, 16);
            this.label12.TabIndex = 58;
            this.label12.Text = "LBL_ITALIC:";
            // 
            // label11
            // 
            this.label11.Location = new System.Drawing.Point(0, 48);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(80, 16);
            this.label11.TabIndex = 57;
            this.label11.Text = "LBL_BOLD:";
            // 
            // pckBackColorNegative
            // 
            this.pckBackColorNegative.Color = System.Drawing.Color.White;
            this.pckBackColorNegative.Location = new System.Drawing.Point(160, 32);
            this.pckBackColorNegative.Name = "pckBackColorNegative";
            this.pckBackColorNegative.Size = new System.Drawing.Size(32, 16);
            this.pckBackColorNegative.TabIndex = 56;
            // 
            // label10
            // 
            this.label10.Location = new System.Drawing.Point(0, 32);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(80, 16);
            this.label10.TabIndex = 55;
            this.label10.Text = "LBL_BACKCOLOR:";
            // 
            // pckBackColorZero
            // 
            this.pckBackColorZero.Color = System.Drawing.Color.White;
            this.pckBackColorZero.Location = new System.Drawing.Point(88, 32);
            this.pckBackColorZero.Name = "pckBackColorZero";
            this.pckBackColorZero.Size = new System.Drawing.Size(32, 16);
            this.pckBackColorZero.TabIndex = 54;
            // 
            // pckColorNegative
            // 
            this.pckColorNegative.Color = System.Drawing.Color.Black;
            this.pckColorNegative.Location = new System.Drawing.Point(160, 16);
            this.pckColorNegative.Name = "pckColorNegative";
            this.pckColorNegative.Size = new System.Drawing.Size(32, 16);
            this.pckColorNegative.TabIndex = 53;
            // 
            // pckColorZero
            // 
            this.pckColorZero.Color = System.Drawing.Color.Black;
            this.pckColorZero.Location = new System.Drawing.Point(88, 16);
            this.pckColorZero.Name = "pckColorZero";
            this.pckColorZero.Size = new System.Drawing.Size(32, 16);
            this.pckColorZero.TabIndex = 52;
            // 
            // label9
            // 
            this.label9.Location = new System.Drawing.Point(0, 16);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(80, 16);
            this.label9.TabIndex = 51;
            this.label9.Text = "LBL_FONT_COLOR:";
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point(136, 0);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(80, 16);
            this.label8.TabIndex = 50;
            this.label8.Text = "LBL_NEGATIVES";
            this.label8.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // label7
            // 
            this.label7.Location = new System.Drawing.Point(72, 0);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(64, 16);
            this.label7.TabIndex = 49;
            this.label7.Text = "LBL_ZEROS";
            this.label7.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lstCategory
            // 
            this.lstCategory.Location = new System.Drawing.Point(8, 32);
            this.lstCategory.Name = "lstCategory";
            this.lstCategory.Size = new System.Drawing.Size(96, 134);
            this.lstCategory.TabIndex = 1;
            this.lstCategory.SelectedIndexChanged += new System.EventHandler(this.lstCategory_SelectedIndexChanged);
            // 
            // udDecimalPositions
            // 
            this.udDecimalPositions.Location = new System.Drawing.Point(176, 32);
            this.udDecimalPositions.Maximum = new System.Decimal(new int[] {
                                                                               20,
                                                                               0,
                                                                               0,
                                                                               0});
            this.udDecimalPositions.Name = "udDecimalPositions";
            this.udDecimalPositions.Size = new System.Drawing.Size(40, 21);
            this.udDecimalPositions.TabIndex = 5;
            this.udDecimalPositions.Value = new decimal(new int[] {
                                                                      2,
                                                                      0,
                                                                      0,
                                                                      0});
            this.udDecimalPositions.ValueChanged += new System.EventHandler(this.udDecimalPositions_ValueChanged);
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(112, 32);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(120, 16);
            this.label6.TabIndex = 4;
            this.label6.Text = "LBL_DECIMAL_POSITIONS:";
            // 
            // panSymbol
            // 
            this.panSymbol.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panSymbol.Controls.Add(this.cmbSymbol);
            this.panSymbol.Controls.Add(this.label15);
            this.panSymbol.Location = new System.Drawing.Point(112, 56);
            this.panSymbol.Name = "panSymbol";
            this.panSymbol.Size = new System.Drawing.Size(130, 24);
            this.panSymbol.TabIndex = 9;
            // 
            // cmbSymbol
            // 
            this.cmbSymbol.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbSymbol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbSymbol.Items.AddRange(new object[] {
                                                           "$",
                                                           "€",
                                                           "£"});
            this.cmbSymbol.Location = new System.Drawing.Point(64, 0);
            this.cmbSymbol.Name = "cmbSymbol";
            this.cmbSymbol.Size = new System.Drawing.Size(66, 21);
            this.cmbSymbol.TabIndex = 7;
            this.cmbSymbol.SelectedIndexChanged += new System.EventHandler(this.cmbSymbol_SelectedIndexChanged);
            // 
            // label15
            // 
            this.label15.Dock = System.Windows.Forms.DockStyle.Left;
            this.label15.Location = new System.Drawing.Point(0, 0);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(80, 24);
            this.label15.TabIndex = 8;
            this.label15.Text = "LBL_SYMBOL:";
            // 
            // panThousandSeparator
            // 
            this.panThousandSeparator.Controls.Add(this.chkThousandSeparator);
            this.panThousandSeparator.Location = new System.Drawing.Point(112, 56);
            this.panThousandSeparator.Name = "panThousandSeparator";
            this.panThousandSeparator.Size = new System.Drawing.Size(128, 16);
            this.panThousandSeparator.TabIndex = 10;
            // 
            // chkThousandSeparator
            // 
            this.chkThousandSeparator.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkThousandSeparator.Location = new System.Drawing.Point(0, 0);
            this.chkThousandSeparator.Name = "chkThousandSeparator";
            this.chkThousandSeparator.Size = new System.Drawing.Size(128, 16);
            this.chkThousandSeparator.TabIndex = 0;
            this.chkThousandSeparator.Text = "LBL_THOUSAND_SEPARATOR";
            this.chkThousandSeparator.CheckedChanged += new System.EventHandler(this.chkThousandSeparator_CheckedChanged);
            // 
            // tabFont
            // 
            this.tabFont.AutoScroll = true;
            this.tabFont.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.tabFont.Controls.Add(this.grpCell);
            this.tabFont.Controls.Add(this.groupBox4);
            this.tabFont.Controls.Add(this.groupBox3);
            this.tabFont.DockPadding.All = 8;
            this.tabFont.Location = new System.Drawing.Point(4, 25);
            this.tabFont.Name = "tabFont";
            this.tabFont.Size = new System.Drawing.Size(240, 345);
            this.tabFont.TabIndex = 0;
            this.tabFont.Text = "LBL_FONT";
            // 
            // grpCell
            // 
            this.grpCell.Controls.Add(this.cmbAlignment);
            this.grpCell.Controls.Add(this.label3);
            this.grpCell.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpCell.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
            this.grpCell.Location = new System.Drawing.Point(8, 192);
            this.grpCell.Name = "grpCell";
            this.grpCell.Size = new System.Drawing.Size(224, 145);
            this.grpCell.TabIndex = 24;
            this.grpCell.Text = "LBL_CELL";
            // 
            // cmbAlignment
            // 
            this.cmbAlignment.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbAlignment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbAlignment.Location = new System.Drawing.Point(88, 16);
            this.cmbAlignment.Name = "cmbAlignment";
            this.cmbAlignment.Size = new System.Drawing.Size(104, 21);
            this.cmbAlignment.TabIndex = 28;
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(8, 16);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(104, 16);
            this.label3.TabIndex = 27;
            this.label3.Text = "LBL_ALIGNMENT:";
            // 
            // groupBox4
            // 
            this.groupBox4.Controls.Add(this.pctBackColor);
            this.groupBox4.Controls.Add(this.pctFontColor);
            this.groupBox4.Controls.Add(this.lblBackColor);
            this.groupBox4.Controls.Add(this.lblFontColor);
            this.groupBox4.Dock = System.Windows.Forms.DockStyle.Top;
            this.groupBox4.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
            this.groupBox4.Location = new System.Drawing.Point(8, 128);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Size = new System.Drawing.Size(224, 64);
            this.groupBox4.TabIndex = 23;
            this.groupBox4.Text = "LBL_COLORS";
            // 
            // pctBackColor
            // 
            this.pctBackColor.Color = System.Drawing.Color.White;
            this.pctBackColor.Location = new System.Drawing.Point(88, 40);
            this.pctBackColor.Name = "pctBackColor";
            this.pctBackColor.Size = new System.Drawing.Size(32, 16);
            this.pctBackColor.TabIndex = 24;
            // 
            // pctFontColor
            // 
            this.pctFontColor.Color = System.Drawing.Color.Black;
            this.pctFontColor.Location = new System.Drawing.Point(88, 16);
            this.pctFontColor.Name = "pctFontColor";
            this.pctFontColor.Size = new System.Drawing.Size(32, 16);
            this.pctFontColor.TabIndex = 23;
            // 
            // lblBackColor
            // 
            this.lblBackColor.Location = new System.Drawing.Point(8, 40);
            this.lblBackColor.Name = "lblBackColor";
            this.lblBackColor.Size = new System.Drawing.Size(104, 16);
            this.lblBackColor.TabIndex = 22;
            this.lblBackColor.Text = "LBL_BACKCOLOR:";
            // 
            // lblFontColor
            // 
            this.lblFontColor.Location = new System.Drawing.Point(8, 16);
            this.lblFontColor.Name = "lblFontColor";
            this.lblFontColor.Size = new System.Drawing.Size(104, 16);
            this.lblFontColor.TabIndex = 21;
            this.lblFontColor.Text = "LBL_FONT_COLOR:";
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.cmbFontType);
            this.groupBox3.Controls.Add(this.chkItalic);
            this.groupBox3.Controls.Add(this.chkUnderlined);
            this.groupBox3.Controls.Add(this.chkBold);
            this.groupBox3.Controls.Add(this.lblFontStyle);
            this.groupBox3.Controls.Add(this.cmbFontSize);
            this.groupBox3.Controls.Add(this.lblFontSize);
            this.groupBox3.Controls.Add(this.lblFontType);
            this.groupBox3.Dock = System.Windows.Forms.DockStyle.Top;
            this.groupBox3.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
            this.groupBox3.Location = new System.Drawing.Point(8, 8);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(224, 120);
            this.groupBox3.TabIndex = 22;
            this.groupBox3.Text = "LBL_FONT";
            // 
            // cmbFontType
            // 
            this.cmbFontType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbFontType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
            this.cmbFontType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbFontType.IntegralHeight = false;
            this.cmbFontType.ItemHeight = 16;
            this.cmbFontType.Location = new System.Drawing.Point(88, 16);
            this.cmbFontType.MaxDropDownItems = 20;
            this.cmbFontType.Name = "cmbFontType";
            this.cmbFontType.Size = new System.Drawing.Size(120, 22);
            this.cmbFontType.TabIndex = 29;
            // 
            // chkItalic
            // 
            this.chkItalic.Checked = true;
            this.chkItalic.CheckState = System.Windows.Forms.CheckState.Indeterminate;
            this.chkItalic.Location = new System.Drawing.Point(88, 80);
            this.chkItalic.Name = "chkItalic";
            this.chkItalic.Size = new System.Drawing.Size(128, 16);
            this.chkItalic.TabIndex = 28;
            this.chkItalic.Text = "LBL_ITALIC";
            this.chkItalic.ThreeState = true;
            // 
            // chkUnderlined
            // 
            this.chkUnderlined.Checked = true;
            this.chkUnderlined.CheckState = System.Windows.Forms.CheckState.Indeterminate;
            this.chkUnderlined.Location = new System.Drawing.Point(88, 96);
            this.chkUnderlined.Name = "chkUnderlined";
            this.chkUnderlined.Size = new System.Drawing.Size(128, 16);
            this.chkUnderlined.TabIndex = 27;
            this.chkUnderlined.Text = "LBL_UNDERLINED";
            this.chkUnderlined.ThreeState = true;
            // 
            // chkBold
            // 
            this.chkBold.Checked = true;
            this.chkBold.CheckState = System.Windows.Forms.CheckState.Indeterminate;
            this.chkBold.Location = new System.Drawing.Point(88, 64);
            this.chkBold.Name = "chkBold";
            this.chkBold.Size = new System.Drawing.Size(128, 16);
            this.chkBold.TabIndex = 26;
            this.chkBold.Text = "LBL_BOLD";
            this.chkBold.ThreeState = true;
            // 
            // lblFontStyle
            // 
            this.lblFontStyle.Location = new System.Drawing.Point(8, 64);
            this.lblFontStyle.Name = "lblFontStyle";
            this.lblFontStyle.Size = new System.Drawing.Size(104, 16);
            this.lblFontStyle.TabIndex = 25;
            this.lblFontStyle.Text = "LBL_FONT_STYLE:";
            // 
            // cmbFontSize
            // 
            this.cmbFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbFontSize.Location = new System.Drawing.Point(88, 40);
            this.cmbFontSize.Name = "cmbFontSize";
            this.cmbFontSize.Size = new System.Drawing.Size(40, 21);
            this.cmbFontSize.TabIndex = 24;
            // 
            // lblFontSize
            // 
            this.lblFontSize.Location = new System.Drawing.Point(8, 40);
            this.lblFontSize.Name = "lblFontSize";
            this.lblFontSize.Size = new System.Drawing.Size(104, 16);
            this.lblFontSize.TabIndex = 23;
            this.lblFontSize.Text = "LBL_FONT_SIZE:";
            // 
            // lblFontType
            // 
            this.lblFontType.Location = new System.Drawing.Point(8, 16);
            this.lblFontType.Name = "lblFontType";
            this.lblFontType.Size = new System.Drawing.Size(104, 16);
            this.lblFontType.TabIndex = 22;
            this.lblFontType.Text = "LBL_FONT_TYPE:";
            // 
            // tabBorder
            // 
            this.tabBorder.AutoScroll = true;
            this.tabBorder.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.tabBorder.Controls.Add(this.label33);
            this.tabBorder.Controls.Add(this.label34);
            this.tabBorder.Controls.Add(this.label31);
            this.tabBorder.Controls.Add(this.label32);
            this.tabBorder.Controls.Add(this.label29);
            this.tabBorder.Controls.Add(this.label30);
            this.tabBorder.Controls.Add(this.label28);
            this.tabBorder.Controls.Add(this.label27);
            this.tabBorder.Controls.Add(this.bcmbRight);
            this.tabBorder.Controls.Add(this.bcmbLeft);
            this.tabBorder.Controls.Add(this.bcmbBottom);
            this.tabBorder.Controls.Add(this.bcmbTop);
            this.tabBorder.Controls.Add(this.pctBorderColor);
            this.tabBorder.Controls.Add(this.chkUseSame);
            this.tabBorder.Controls.Add(this.cmbRight);
            this.tabBorder.Controls.Add(this.lblRight);
            this.tabBorder.Controls.Add(this.cmbTop);
            this.tabBorder.Controls.Add(this.lblTop);
            this.tabBorder.Controls.Add(this.cmbBottom);
            this.tabBorder.Controls.Add(this.lblBottom);
            this.tabBorder.Controls.Add(this.cmbLeft);
            this.tabBorder.Controls.Add(this.lblLeft);
            this.tabBorder.Controls.Add(this.lblColor);
            this.tabBorder.Location = new System.Drawing.Point(4, 25);
            this.tabBorder.Name = "tabBorder";
            this.tabBorder.Size = new System.Drawing.Size(240, 345);
            this.tabBorder.TabIndex = 2;
            this.tabBorder.Text = "LBL_BORDERS";
            // 
            // label33
            // 
            this.label33.Location = new System.Drawing.Point(64, 248);
            this.label33.Name = "label33";
            this.label33.Size = new System.Drawing.Size(56, 16);
            this.label33.TabIndex = 27;
            this.label33.Text = "LBL_STYLE:";
            // 
            // label34
            // 
            this.label34.Location = new System.Drawing.Point(64, 224);
            this.label34.Name = "label34";
            this.label34.Size = new System.Drawing.Size(56, 16);
            this.label34.TabIndex = 26;
            this.label34.Text = "LBL_SIZE:";
            // 
            // label31
            // 
            this.label31.Location = new System.Drawing.Point(64, 200);
            this.label31.Name = "label31";
            this.label31.Size = new System.Drawing.Size(56, 16);
            this.label31.TabIndex = 25;
            this.label31.Text = "LBL_STYLE:";
            // 
            // label32
            // 
            this.label32.Location = new System.Drawing.Point(64, 176);
            this.label32.Name = "label32";
            this.label32.Size = new System.Drawing.Size(56, 16);
            this.label32.TabIndex = 24;
            this.label32.Text = "LBL_SIZE:";
            // 
            // label29
            // 
            this.label29.Location = new System.Drawing.Point(64, 152);
            this.label29.Name = "label29";
            this.label29.Size = new System.Drawing.Size(56, 16);
            this.label29.TabIndex = 23;
            this.label29.Text = "LBL_STYLE:";
            // 
            // label30
            // 
            this.label30.Location = new System.Drawing.Point(64, 128);
            this.label30.Name = "label30";
            this.label30.Size = new System.Drawing.Size(56, 16);
            this.label30.TabIndex = 22;
            this.label30.Text = "LBL_SIZE:";
            // 
            // label28
            // 
            this.label28.Location = new System.Drawing.Point(64, 104);
            this.label28.Name = "label28";
            this.label28.Size = new System.Drawing.Size(56, 16);
            this.label28.TabIndex = 21;
            this.label28.Text = "LBL_STYLE:";
            // 
            // label27
            // 
            this.label27.Location = new System.Drawing.Point(64, 80);
            this.label27.Name = "label27";
            this.label27.Size = new System.Drawing.Size(56, 16);
            this.label27.TabIndex = 20;
            this.label27.Text = "LBL_SIZE:";
            // 
            // bcmbRight
            // 
            this.bcmbRight.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
            this.bcmbRight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.bcmbRight.IntegralHeight = false;
            this.bcmbRight.Location = new System.Drawing.Point(120, 248);
            this.bcmbRight.MaxDropDownItems = 20;
            this.bcmbRight.Name = "bcmbRight";
            this.bcmbRight.Size = new System.Drawing.Size(72, 22);
            this.bcmbRight.TabIndex = 19;
            // 
            // bcmbLeft
            // 
            this.bcmbLeft.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
            this.bcmbLeft.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.bcmbLeft.IntegralHeight = false;
            this.bcmbLeft.Location = new System.Drawing.Point(120, 200);
            this.bcmbLeft.MaxDropDownItems = 20;
            this.bcmbLeft.Name = "bcmbLeft";
            this.bcmbLeft.Size = new System.Drawing.Size(72, 22);
            this.bcmbLeft.TabIndex = 18;
            // 
            // bcmbBottom
            // 
            this.bcmbBottom.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
            this.bcmbBottom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.bcmbBottom.IntegralHeight = false;
            this.bcmbBottom.Location = new System.Drawing.Point(120, 152);
            this.bcmbBottom.MaxDropDownItems = 20;
            this.bcmbBottom.Name = "bcmbBottom";
            this.bcmbBottom.Size = new System.Drawing.Size(72, 22);
            this.bcmbBottom.TabIndex = 17;
            // 
            // bcmbTop
            // 
            this.bcmbTop.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
            this.bcmbTop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.bcmbTop.IntegralHeight = false;
            this.bcmbTop.Location = new System.Drawing.Point(120, 104);
            this.bcmbTop.MaxDropDownItems = 20;
            this.bcmbTop.Name = "bcmbTop";
            this.bcmbTop.Size = new System.Drawing.Size(72, 22);
            this.bcmbTop.TabIndex = 16;
            this.bcmbTop.SelectedIndexChanged += new System.EventHandler(this.bcmbTop_SelectedIndexChanged);
            // 
            // pctBorderColor
            // 
            this.pctBorderColor.Color = System.Drawing.Color.Black;
            this.pctBorderColor.Location = new System.Drawing.Point(120, 56);
            this.pctBorderColor.Name = "pctBorderColor";
            this.pctBorderColor.Size = new System.Drawing.Size(32, 16);
            this.pctBorderColor.TabIndex = 15;
            // 
            // chkUseSame
            // 
            this.chkUseSame.Location = new System.Drawing.Point(8, 8);
            this.chkUseSame.Name = "chkUseSame";
            this.chkUseSame.Size = new System.Drawing.Size(184, 40);
            this.chkUseSame.TabIndex = 13;
            this.chkUseSame.Text = "LBL_USE_SAME";
            this.chkUseSame.CheckedChanged += new System.EventHandler(this.chkUseSame_CheckedChanged);
            // 
            // cmbRight
            // 
            this.cmbRight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbRight.Items.AddRange(new object[] {
                                                          "",
                                                          "0",
                                                          "1",
                                                          "2",
                                                          "3",
                                                          "4",
                                                          "5",
                                                          "6"});
            this.cmbRight.Location = new System.Drawing.Point(120, 224);
            this.cmbRight.Name = "cmbRight";
            this.cmbRight.Size = new System.Drawing.Size(72, 21);
            this.cmbRight.TabIndex = 12;
            // 
            // lblRight
            // 
            this.lblRight.Location = new System.Drawing.Point(8, 224);
            this.lblRight.Name = "lblRight";
            this.lblRight.Size = new System.Drawing.Size(64, 16);
            this.lblRight.TabIndex = 11;
            this.lblRight.Text = "LBL_RIGHT:";
            // 
            // cmbTop
            // 
            this.cmbTop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbTop.Items.AddRange(new object[] {
                                                        "",
                                                        "0",
                                                        "1",
                                                        "2",
                                                        "3",
                                                        "4",
                                                        "5",
                                                        "6"});
            this.cmbTop.Location = new System.Drawing.Point(120, 80);
            this.cmbTop.Name = "cmbTop";
            this.cmbTop.Size = new System.Drawing.Size(72, 21);
            this.cmbTop.TabIndex = 10;
            this.cmbTop.SelectedIndexChanged += new System.EventHandler(this.cmbTop_SelectedIndexChanged);
            // 
            // lblTop
            // 
            this.lblTop.Location = new System.Drawing.Point(8, 80);
            this.lblTop.Name = "lblTop";
            this.lblTop.Size = new System.Drawing.Size(56, 16);
            this.lblTop.TabIndex = 9;
            this.lblTop.Text = "LBL_TOP:";
            // 
            // cmbBottom
            // 
            this.cmbBottom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbBottom.Items.AddRange(new object[] {
                                                           "",
                                                           "0",
                                                           "1",
                                                           "2",
                                                           "3",
                                                           "4",
                                                           "5",
                                                           "6"});
            this.cmbBottom.Location = new System.Drawing.Point(120, 128);
            this.cmbBottom.Name = "cmbBottom";
            this.cmbBottom.Size = new System.Drawing.Size(72, 21);
            this.cmbBottom.TabIndex = 8;
            // 
            // lblBottom
            // 
            this.lblBottom.Location = new System.Drawing.Point(8, 128);
            this.lblBottom.Name = "lblBottom";
            this.lblBottom.Size = new System.Drawing.Size(72, 16);
            this.lblBottom.TabIndex = 7;
            this.lblBottom.Text = "LBL_BOTTOM:";
            // 
            // cmbLeft
            // 
            this.cmbLeft.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbLeft.Items.AddRange(new object[] {
                                                         "",
                                                         "0",
                                                         "1",
                                                         "2",
                                                         "3",
                                                         "4",
                                                         "5",
                                                         "6"});
            this.cmbLeft.Location = new System.Drawing.Point(120, 176);
            this.cmbLeft.Name = "cmbLeft";
            this.cmbLeft.Size = new System.Drawing.Size(72, 21);
            this.cmbLeft.TabIndex = 6;
            // 
            // lblLeft
            // 
            this.lblLeft.Location = new System.Drawing.Point(8, 176);
            this.lblLeft.Name = "lblLeft";
            this.lblLeft.Size = new System.Drawing.Size(56, 16);
            this.lblLeft.TabIndex = 5;
            this.lblLeft.Text = "LBL_LEFT:";
            // 
            // lblColor
            // 
            this.lblColor.Location = new System.Drawing.Point(8, 56);
            this.lblColor.Name = "lblColor";
            this.lblColor.Size = new System.Drawing.Size(104, 16);
            this.lblColor.TabIndex = 0;
            this.lblColor.Text = "LBL_COLOR:";
            // 
            // tabGraph
            // 
            this.tabGraph.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.tabGraph.Controls.Add(this.label22);
            this.tabGraph.Controls.Add(this.rdoColumns);
            this.tabGraph.Controls.Add(this.rdoRows);
            this.tabGraph.Controls.Add(this.label21);
            this.tabGraph.Controls.Add(this.label16);
            this.tabGraph.Controls.Add(this.cmbType);
            this.tabGraph.Controls.Add(this.multiColorPicker1);
            this.tabGraph.Controls.Add(this.chkShowNumbers);
            this.tabGraph.Location = new System.Drawing.Point(4, 25);
            this.tabGraph.Name = "tabGraph";
            this.tabGraph.Size = new System.Drawing.Size(240, 345);
            this.tabGraph.TabIndex = 5;
            this.tabGraph.Text = "LBL_BARS";
            // 
            // label22
            // 
            this.label22.Location = new System.Drawing.Point(8, 96);
            this.label22.Name = "label22";
            this.label22.Size = new System.Drawing.Size(100, 16);
            this.label22.TabIndex = 14;
            this.label22.Text = "LBL_COLORS:";
            // 
            // rdoColumns
            // 
            this.rdoColumns.Location = new System.Drawing.Point(112, 48);
            this.rdoColumns.Name = "rdoColumns";
            this.rdoColumns.Size = new System.Drawing.Size(120, 16);
            this.rdoColumns.TabIndex = 13;
            this.rdoColumns.Text = "LBL_COLUMNS";
            // 
            // rdoRows
            // 
            this.rdoRows.Location = new System.Drawing.Point(112, 32);
            this.rdoRows.Name = "rdoRows";
            this.rdoRows.Size = new System.Drawing.Size(120, 16);
            this.rdoRows.TabIndex = 12;
            this.rdoRows.Text = "LBL_ROWS";
            // 
            // label21
            // 
            this.label21.Location = new System.Drawing.Point(8, 32);
            this.label21.Name = "label21";
            this.label21.Size = new System.Drawing.Size(100, 16);
            this.label21.TabIndex = 11;
            this.label21.Text = "LBL_SERIES_IN:";
            // 
            // label16
            // 
            this.label16.Location = new System.Drawing.Point(8, 8);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(104, 16);
            this.label16.TabIndex = 10;
            this.label16.Text = "LBL_GRAPH_TYPE:";
            // 
            // cmbType
            // 
            this.cmbType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbType.Location = new System.Drawing.Point(112, 8);
            this.cmbType.Name = "cmbType";
            this.cmbType.Size = new System.Drawing.Size(121, 20);
            this.cmbType.TabIndex = 9;
            // 
            // multiColorPicker1
            // 
            this.multiColorPicker1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.multiColorPicker1.AutoScroll = true;
            this.multiColorPicker1.Location = new System.Drawing.Point(8, 112);
            this.multiColorPicker1.Name = "multiColorPicker1";
            this.multiColorPicker1.Size = new System.Drawing.Size(224, 168);
            this.multiColorPicker1.TabIndex = 8;
            // 
            // chkShowNumbers
            // 
            this.chkShowNumbers.Location = new System.Drawing.Point(8, 72);
            this.chkShowNumbers.Name = "chkShowNumbers";
            this.chkShowNumbers.Size = new System.Drawing.Size(224, 16);
            this.chkShowNumbers.TabIndex = 7;
            this.chkShowNumbers.Text = "LBL_SHOW_NUMBERS";
            // 
            // cmbApplyTo
            // 
            this.cmbApplyTo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbApplyTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbApplyTo.Location = new System.Drawing.Point(100, 0);
            this.cmbApplyTo.Name = "cmbApplyTo";
            this.cmbApplyTo.Size = new System.Drawing.Size(138, 21);
            this.cmbApplyTo.TabIndex = 9;
            this.cmbApplyTo.SelectedIndexChanged += new System.EventHandler(this.cmbApplyTo_SelectedIndexChanged);
            // 
            // lblApplyTo
            // 
            this.lblApplyTo.BackColor = System.Drawing.Color.White;
            this.lblApplyTo.Location = new System.Drawing.Point(0, 4);
            this.lblApplyTo.Name = "lblApplyTo";
            this.lblApplyTo.Size = new System.Drawing.Size(104, 16);
            this.lblApplyTo.TabIndex = 8;
            this.lblApplyTo.Text = "LBL_APPLY_TO:";
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.White;
            this.panel1.Controls.Add(this.cmbApplyTo);
            this.panel1.Controls.Add(this.lblApplyTo);
            this.panel1.Controls.Add(this.lblNotValid);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.DockPadding.Top = 3;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(248, 24);
            this.panel1.TabIndex = 15;
            // 
            // lblNotValid
            // 
            this.lblNotValid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblNotValid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblNotValid.Location = new System.Drawing.Point(0, 3);
            this.lblNotValid.Name = "lblNotValid";
            this.lblNotValid.Size = new System.Drawing.Size(248, 21);
            this.lblNotValid.TabIndex = 16;
            this.lblNotValid.Text = "label23";
            this.lblNotValid.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // frmFormat
            // 
            this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.panPanelInferior);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.Name = "frmFormat";
            this.Size = new System.Drawing.Size(248, 432);
            this.Load += new System.EventHandler(this.frmFormat_Load);
            this.panPanelInferior.ResumeLayout(false);
            this.tabControl1.ResumeLayout(false);
            this.tabNumber.ResumeLayout(false);
            this.panMisc.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.udScalingFactor)).EndInit();
            this.panNegativeNumbers.ResumeLayout(false);
            this.grpCustom.ResumeLayout(false);
            this.panCustom1.ResumeLayout(false);
            this.panCustom.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.udDecimalPositions)).EndInit();
            this.panSymbol.ResumeLayout(false);
            this.panThousandSeparator.ResumeLayout(false);
            this.tabFont.ResumeLayout(false);
            this.grpCell.ResumeLayout(false);
            this.groupBox4.ResumeLayout(false);
            this.groupBox3.ResumeLayout(false);
            this.tabBorder.ResumeLayout(false);
            this.tabGraph.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion

        #region Control Events

		/// <summary>
		/// Copies every control into _format, taking _formatDefault's value wherever a combo shows
		/// its blank entry, and ends by calling ApplyChanges. Every save is therefore written into
		/// the list at once. Each SelectedItem read here assumes a selection exists, which init
		/// provides by setting index 0 before loading.
		/// </summary>
		private void SaveValues()
		{
			_format.Bold = chkBold.CheckState;
			_format.Italic = chkItalic.CheckState;
			_format.Underlined = chkUnderlined.CheckState;
			// The blank entry keeps the default's family; otherwise the combo's Text is used.
			_format.FontFamily = cmbFontType.SelectedItem.ToString()==string.Empty?_formatDefault.FontFamily:cmbFontType.Text;
			_format.FontSize = cmbFontSize.SelectedItem.ToString()==string.Empty?_formatDefault.FontSize:Convert.ToInt32(cmbFontSize.SelectedItem);
			_format.BackColor = pctBackColor.Color;
			_format.FontColor = pctFontColor.Color;
			_format.Decimals = Decimal.ToInt32(udDecimalPositions.Value);
			// A spinner value of 0 falls back to the default's scaling factor.
			_format.ScalingFactor = udScalingFactor.Value==0?_formatDefault.ScalingFactor:udScalingFactor.Value;
			string alignmentCenter = Tx.Get("LBL_ALIGNMENT_CENTER");
			string alignmentLeft = Tx.Get("LBL_ALIGNMENT_LEFT");
			string alignmentRight = Tx.Get("LBL_ALIGNMENT_RIGHT");
			// Starts from the default's alignment and is replaced only when one of the three named
			// entries is chosen.
			_format.Alignment = _formatDefault.Alignment;
			if (cmbAlignment.SelectedItem.ToString() != string.Empty)
			{
				if (cmbAlignment.SelectedItem.ToString() == alignmentCenter)
				{
					_format.Alignment = System.Drawing.ContentAlignment.TopCenter;
				}
				else if (cmbAlignment.SelectedItem.ToString() == alignmentLeft)
				{
					_format.Alignment = System.Drawing.ContentAlignment.TopLeft;
				}
				else if (cmbAlignment.SelectedItem.ToString() == alignmentRight)
				{
					_format.Alignment = System.Drawing.ContentAlignment.TopRight;
				}
			}
			_format.ThousandSeparator = chkThousandSeparator.Checked;
			_format.Prefix = txtPrefix.Text;
			_format.Suffix = txtSuffix.Text;
			_format.Border.Color = pctBorderColor.Color;
			// Each side falls back to the default's width when blank. For example, "3" becomes 3,
			// and blank with a conflicted default gives the -1 marker set in init.
			_format.Border.Top = cmbTop.SelectedItem.ToString()!=string.Empty?Convert.ToInt32(cmbTop.SelectedItem.ToString()):_formatDefault.Border.Top;
			_format.Border.Bottom = cmbBottom.SelectedItem.ToString()!=string.Empty?Convert.ToInt32(cmbBottom.SelectedItem.ToString()):_formatDefault.Border.Bottom;
			_format.Border.Left = cmbLeft.SelectedItem.ToString()!=string.Empty?Convert.ToInt32(cmbLeft.SelectedItem.ToString()):_formatDefault.Border.Left;
			_format.Border.Right = cmbRight.SelectedItem.ToString()!=string.Empty?Convert.ToInt32(cmbRight.SelectedItem.ToString()):_formatDefault.Border.Right;
			_format.Border.UseSame = chkUseSame.Checked;

			// The selected style item is cast straight to DashStyle. A blank item falls back to
			// the default's style for that side.
			if (bcmbTop.SelectedItem.ToString() != string.Empty)
			{
				_format.Border.TopStyle = (DashStyle)bcmbTop.SelectedItem;
			}
			else
			{
				_format.Border.TopStyle = _formatDefault.Border.TopStyle;
			}
			if (bcmbBottom.SelectedItem.ToString() != string.Empty)
			{
				_format.Border.BottomStyle = (DashStyle)bcmbBottom.SelectedItem;
			}
			else
			{
				_format.Border.BottomStyle = _formatDefault.Border.BottomStyle;
			}
			if (bcmbLeft.SelectedItem.ToString() != string.Empty)
			{
				_format.Border.LeftStyle = (DashStyle)bcmbLeft.SelectedItem;
			}
			else
			{
				_format.Border.LeftStyle = _formatDefault.Border.LeftStyle;
			}
			if (bcmbRight.SelectedItem.ToString() != string.Empty)
			{
				_format.Border.RightStyle = (DashStyle)bcmbRight.SelectedItem;
			}
			else
			{
				_format.Border.RightStyle = _formatDefault.Border.RightStyle;
			}
			
			_format.Zeros.Bold = chkBoldZero.CheckState;
			_format.Zeros.Italic = chkItalicZero.CheckState;
			_format.Zeros.Underlined = chkUnderlineZero.CheckState;
			_format.Zeros.BackColor = pckBackColorZero.Color;
			_format.Zeros.FontColor = pckColorZero.Color;
			_format.Zeros.Prefix = txtPrefixZero.Text;
			_format.Zeros.Suffix = txtSuffixZero.Text;

			_format.Negatives.Bold = chkBoldNegative.CheckState;
			_format.Negatives.Italic = chkItalicNegative.CheckState;
			_format.Negatives.Underlined = chkUnderlineNegative.CheckState;
			_format.Negatives.BackColor = pckBackColorNegative.Color;
			_format.Negatives.FontColor = pckColorNegative.Color;
			_format.Negatives.Prefix = txtPrefixNegative.Text;
			_format.Negatives.Suffix = txtSuffixNegative.Text;

			_format.MissingColor = pckMissing.Color;

			// Updated only when an example row is selected; otherwise the value left in the reused
			// _format from an earlier save remains.
			if (lstvExamples.SelectedItems.Count != 0)
			{
				_format.SelectedNegativeNumberOption = lstvExamples.SelectedItems[0].Index;
			}

			_format.SelectedCategory = lstCategory.SelectedIndex;

			string cultureDS = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator;
			string cultureBadDS = cultureDS == "." ? "," : ".";
			if (txtScale.Text.IndexOf(cultureBadDS) != -1)
			{
				txtScale.Text = txtScale.Text.Replace(cultureBadDS, cultureDS);
			}

			// An empty scale becomes 0 here. The Apply path never reaches this with empty text,
			// because Validations rejects it first.
			_format.Scale = txtScale.Text != string.Empty ? Convert.ToDouble(txtScale.Text) : 0;
            // Blank text clears the MaxValue property on _format instead of storing a number;
            // otherwise the text is parsed as a 64-bit integer.
            if (txtMaxValue.Text != string.Empty)
            {
                _format.MaxValue = Convert.ToInt64(txtMaxValue.Text);
            }
            else
            {
                _format.ClearProperty(Ixnetra.UI.Controls.Properties.MaxValue);
            }

            // _format takes the picker's current List object as its bar colours.
            _format.BarColors = multiColorPicker1.List;
            _format.ShowNumbersOnBars = chkShowNumbers.Checked;
            switch (cmbType.SelectedIndex)
            {
                case 0:
                    _format.ChartType = ChartType.HorizontalWithDodge;
                    break;
                case 1:
                    _format.ChartType = ChartType.Vertical;
                    break;
                case 2:
                    _format.ChartType = ChartType.HorizontalWithStack;
                    break;
                case 3:
                    _format.ChartType = ChartType.VerticalWithStack;
                    break;
                case 4:
                    _format.ChartType = ChartType.LineWithoutCap;
                    break;
                case 5:
                    _format.ChartType = ChartType.Pie;
                    break;
            }

            // Columns maps to Axe.Col and rows to Axe.Row.
            _format.SeriesIn = rdoColumns.Checked ? Axe.Col : Axe.Row;
            // The percentage category gets a multiplier of 100; every other category gets 1. The
            // category is identified by comparing its text with Tx.Get("LBL_PERCENTAGE").
            if (lstCategory.SelectedItem.ToString() == Tx.Get("LBL_PERCENTAGE"))
            {
                _format.Multiplier = 100;
            }
            else
            {
                _format.Multiplier = 1;
            }
			ApplyChanges();
		}

		/// <summary>
		/// Same target mapping as btnApply_Click, but without Validations and without raising
		/// Apply. The button is created hidden by the designer.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			SaveValues();
			if (cmbApplyTo.SelectedItem.ToString() == lbl_all)
			{
				this.ApplyTo = FormattableItemsEnum.All;
			}
			else if (cmbApplyTo.SelectedItem.ToString() == lbl_column_header)
			{
				this.ApplyTo = FormattableItemsEnum.ColumnHeader;
			}
			else if (cmbApplyTo.SelectedItem.ToString() == lbl_content)
			{
				this.ApplyTo = FormattableItemsEnum.Content;
			}
			else if (cmbApplyTo.SelectedItem.ToString() == lbl_row_header)
			{
				this.ApplyTo = FormattableItemsEnum.RowHeader;
			}
			else if (cmbApplyTo.SelectedItem.ToString() == lbl_selection)
			{
				this.ApplyTo = FormattableItemsEnum.Selection;
			}
			else if (cmbApplyTo.SelectedItem.ToString() == lbl_axis)
			{
				this.ApplyTo = FormattableItemsEnum.Axis;
			}
            else if (cmbApplyTo.SelectedItem.ToString() == lbl_bars)
            {
                this.ApplyTo = FormattableItemsEnum.SeriesIn;
            }
			else if (cmbApplyTo.SelectedItem.ToString() == lbl_reference)
			{
				this.ApplyTo = FormattableItemsEnum.Reference;
			}
		}

		

		private void frmFormat_Load(object sender, System.EventArgs e)
		{
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Checking the box copies the top width and style to the other three sides and disables
		/// those six controls; top stays editable. Unchecking re-enables them without restoring
		/// their earlier values.
		/// </summary>
		private void chkUseSame_CheckedChanged(object sender, System.EventArgs e)
		{
			if (chkUseSame.Checked)
			{
				// Chained assignments run right to left, so the top index flows to bottom, then
				// left, then right.
				bcmbRight.SelectedIndex = bcmbLeft.SelectedIndex = bcmbBottom.SelectedIndex = bcmbTop.SelectedIndex;
				cmbRight.SelectedIndex = cmbBottom.SelectedIndex = cmbLeft.SelectedIndex = cmbTop.SelectedIndex;
				bcmbRight.Enabled = bcmbLeft.Enabled = bcmbBottom.Enabled = cmbRight.Enabled = cmbLeft.Enabled = cmbBottom.Enabled = false;
			}
			else
			{
				bcmbRight.Enabled = bcmbLeft.Enabled = bcmbBottom.Enabled = cmbRight.Enabled = cmbLeft.Enabled = cmbBottom.Enabled = true;
			}
		}

		/// <summary>
		/// While the sides are linked, each change to the top width is mirrored to the other three.
		/// </summary>
		private void cmbTop_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (chkUseSame.Checked)
			{
				cmbRight.SelectedIndex = cmbLeft.SelectedIndex = cmbBottom.SelectedIndex = cmbTop.SelectedIndex;
			}
		}

		/// <summary>
		/// Turns any change into a single power-of-ten step. For example, from 10 (exponent 1),
		/// stepping up gives a value above 10, so the exponent becomes 2 and the value is rewritten
		/// to 100. From 1, stepping down gives exponent -1 and 0.1. A typed 5000 from 100 also
		/// moves only one step, to 1000.
		/// </summary>
		private void udScalingFactor_ValueChanged(object sender, System.EventArgs e)
		{
			if (!_cancelChanged)
			{
				// The writes below raise ValueChanged again; with the flag set, that nested call
				// does nothing.
				_cancelChanged = true;
				if (udScalingFactor.Value > _scalingLastValue)
				{
					_scalingFactorActualValue++;
				}
				else if (udScalingFactor.Value < _scalingLastValue)
				{
					_scalingFactorActualValue--;
				}
				// Whole powers of ten are shown without decimals, so the places are reset before
				// writing 1, 10, 100 and so on.
				udScalingFactor.DecimalPlaces = 0;
				if (_scalingFactorActualValue >= 0)
				{
					// Builds "1" followed by the exponent's number of zeros. For example, exponent
					// 3 gives "1000".
					udScalingFactor.Value = Convert.ToDecimal("1" + new String('0', _scalingFactorActualValue));
				}
				else
				{
					udScalingFactor.DecimalPlaces = Math.Abs(_scalingFactorActualValue);
					// Shows as many decimal places as the exponent's magnitude. For example,
					// exponent -3 gives "0." + "00" + "1" = "0.001" with 3 places.
					udScalingFactor.Value = Convert.ToDecimal("0." + new String('0', Math.Abs(_scalingFactorActualValue) - 1) + "1");
				}
				_scalingLastValue = udScalingFactor.Value;
				_cancelChanged = false;
			}
		}

		/// <summary>
		/// Remembers the chosen negative-example row before the examples are rebuilt. It then hides
		/// every option panel and shows only those for the chosen category, rewriting prefixes and
		/// suffixes to match. The list is 147 high by default and 134 for Custom, making room for
		/// the extra panel.
		/// </summary>
		private void lstCategory_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lstCategory.SelectedItem != null)
			{
				if (lstvExamples.SelectedItems.Count != 0)
				{
					_examplesSelectedIndex = lstvExamples.SelectedIndices[0];
				}

                if (_isFormattingAGraph == false)
                {
                    this.grpCustom.Visible = false;
                }
                else
                {
                    this.grpCustom.Visible = true;
                }

				panCustom.Visible = false;
				panMisc.Visible = false;
				panThousandSeparator.Visible = false;
				panSymbol.Visible = false;
				panNegativeNumbers.Visible = false;
                lstCategory.Height = 147;

				// Number strips any currency symbol from the negative prefix and "%" from the
				// negative suffix, and clears the other prefixes and suffixes. A switch away from
				// Currency or Percentage therefore leaves plain numbers.
				if (lstCategory.SelectedItem.ToString() == Tx.Get("LBL_NUMBER"))
				{
					txtPrefix.Text = string.Empty;
					txtSuffix.Text = string.Empty;
					if (_symbol != string.Empty)
						txtPrefixNegative.Text = txtPrefixNegative.Text.Replace(_symbol, string.Empty);
					txtSuffixNegative.Text = txtSuffixNegative.Text.Replace("%", string.Empty);
					txtPrefixZero.Text = string.Empty;
					txtSuffixZero.Text = string.Empty;
					panThousandSeparator.Visible = true;
					panNegativeNumbers.Visible = true;
					GenerateNumberExamples(false);
					if (_examplesSelectedIndex != -1)
					{
						// The example list always holds four rows, so a remembered index of 0 to 3
						// is still valid after regeneration.
						this.lstvExamples.Items[_examplesSelectedIndex].Selected = true;
					}
				}
				else if (lstCategory.SelectedItem.ToString() == Tx.Get("LBL_CURRENCY"))
				{
					txtSuffix.Text = string.Empty;
					txtSuffixNegative.Text = string.Empty;
					txtSuffixZero.Text = string.Empty;
					// Forcing the separator on runs chkThousandSeparator_CheckedChanged, which
					// also regenerates the examples before the explicit call below.
					chkThousandSeparator.Checked = true;
					panNegativeNumbers.Visible = true;
					panSymbol.Visible = true;
					if (cmbSymbol.SelectedIndex == -1)
					{
						// With no symbol yet chosen, the first entry is used, so the reads of
						// SelectedItem below are not null.
						cmbSymbol.SelectedIndex = 0;
					}
					txtPrefix.Text = cmbSymbol.SelectedItem.ToString();
					txtPrefixNegative.Text = cmbSymbol.SelectedItem.ToString();
					txtPrefixZero.Text = cmbSymbol.SelectedItem.ToString();
					GenerateNumberExamples(true);
					if (_examplesSelectedIndex != -1)
					{
						this.lstvExamples.Items[_examplesSelectedIndex].Selected = true;
					}
				}
				else if (lstCategory.SelectedItem.ToString() == Tx.Get("LBL_PERCENTAGE"))
				{
					// Percentage only sets "%" suffixes. Prefixes are left as they are, and every
					// option panel stays hidden.
					txtSuffix.Text = "%";
					txtSuffixNegative.Text = "%";
					txtSuffixZero.Text = "%";
				}
				else if (lstCategory.SelectedItem.ToString() == Tx.Get("LBL_CUSTOM"))
				{
					panThousandSeparator.Visible = true;
                    // The zero/negative custom panel appears only outside graph mode, while
                    // grpCustom is shown for Custom in both modes.
                    if (_isFormattingAGraph == false)
                    {
                        panCustom.Visible = true;
                    }
					this.grpCustom.Visible = true;
					panMisc.Visible = true;
                    lstCategory.Height = 134;
				}
			}
		}

		/// <summary>
		/// Builds four rows with the same text, symbol + "1" + separator + "234" + decimals, and
		/// then styles each as one negative-number display. The row order is the same order
		/// lstvExamples_SelectedIndexChanged maps back to prefixes and colours. For example, with
		/// "$", a separator and 2 decimals, row 2 reads "($1,234.98)".
		/// </summary>
		private void GenerateNumberExamples(bool isCurrency)
		{
			lstvExamples.Clear();
			// The example separator is always a comma, whatever the current culture uses.
			string s_3030 = chkThousandSeparator.Checked ? "," : "";
			// _symbol is kept because the negative-style handler adds it to the negative prefix.
			// Calls with false clear it.
			_symbol = isCurrency ? cmbSymbol.SelectedItem.ToString() : "";
			string s_dp = string.Empty;
			if (udDecimalPositions.Value != 0)
			{
                // The length includes the dot, so 2 decimals gives ".98". The spinner's maximum of
                // 20 needs 21 characters, which is the full string length.
                s_dp = ".98765432109876543210".Substring(0, Convert.ToInt32(udDecimalPositions.Value) + 1);
			}

			lstvExamples.Items.Add(_symbol + "1" + s_3030 + "234" + s_dp);
			lstvExamples.Items.Add(_symbol + "1" + s_3030 + "234" + s_dp);
			lstvExamples.Items.Add(_symbol + "1" + s_3030 + "234" + s_dp);
			lstvExamples.Items.Add(_symbol + "1" + s_3030 + "234" + s_dp);
			// negative
			lstvExamples.Items[0].Text = "-" + lstvExamples.Items[0].Text;
			// negative red
			lstvExamples.Items[1].ForeColor = Color.Red;
			// negative parenthesis
			lstvExamples.Items[2].Text = "(" + lstvExamples.Items[2].Text + ")";
			// negative parenthesis red
			lstvExamples.Items[3].ForeColor = Color.Red;
			lstvExamples.Items[3].Text = "(" + lstvExamples.Items[3].Text + ")";
		}

		/// <summary>
		/// Uses IsCurrencySelected so the currency symbol stays in the examples only while Currency
		/// is the active category.
		/// </summary>
		private void udDecimalPositions_ValueChanged(object sender, System.EventArgs e)
		{
			GenerateNumberExamples(IsCurrencySelected());
		}

		private void chkThousandSeparator_CheckedChanged(object sender, System.EventArgs e)
		{
			GenerateNumberExamples(IsCurrencySelected());
		}

		/// <summary>
		/// True only when the category is Currency and a symbol is chosen. That makes the symbol
		/// read in GenerateNumberExamples non-null whenever true is passed.
		/// </summary>
		private bool IsCurrencySelected()
		{
			return lstCategory.SelectedItem != null
				&& lstCategory.SelectedItem.ToString() == Tx.Get("LBL_CURRENCY")
				&& cmbSymbol.SelectedItem != null;
		}

		/// <summary>
		/// Writes the symbol as the plain, negative and zero prefixes, replacing whatever they
		/// held, and rebuilds the examples with it.
		/// </summary>
		private void cmbSymbol_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			txtPrefix.Text = cmbSymbol.SelectedItem.ToString();
			txtPrefixNegative.Text = cmbSymbol.SelectedItem.ToString();
			txtPrefixZero.Text = cmbSymbol.SelectedItem.ToString();
			GenerateNumberExamples(true);
		}

		/// <summary>
		/// Maps the focused example row to negative settings. With "$": row 0 gives prefix "-$" in
		/// black, row 1 gives prefix "$" in red, and rows 2 and 3 give "($" with suffix ")" in
		/// black or red. Back colour and styles are left unchanged.
		/// </summary>
		private void lstvExamples_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lstvExamples.FocusedItem != null)
			{
				switch (lstvExamples.FocusedItem.Index)
				{
					case 0:
						txtPrefixNegative.Text = "-" + _symbol;
						pckColorNegative.Color = Color.Black;
						txtSuffixNegative.Text = string.Empty;
						break;
					case 1:
						pckColorNegative.Color = Color.Red;
						txtPrefixNegative.Text = _symbol;
						txtSuffixNegative.Text = string.Empty;
						break;
					case 2:
						txtPrefixNegative.Text = "(" + _symbol;
						txtSuffixNegative.Text = ")";
						pckColorNegative.Color = Color.Black;
						break;
					case 3:
						txtPrefixNegative.Text = "(" + _symbol;
						txtSuffixNegative.Text = ")";
						pckColorNegative.Color = Color.Red;
						break;
				}
			}
		}
        #endregion

        #region Additional Events

		/// <summary>
		/// Copies the saved values into every list item, once for the main fields and once each for
		/// the border, zero and negative parts. The matching part of _formatDefault is passed
		/// alongside each copy. _format then has ClearClearedProperies called.
		/// </summary>
		private void ApplyChanges()
		{
			foreach (Format f in _formats)
			{
                Format.CopyFormat(_format, f, _formatDefault);
                _format.Border.CopyTo(f.Border, _formatDefault.Border);
                _format.Zeros.CopyTo(f.Zeros, _formatDefault.Zeros);
                _format.Negatives.CopyTo(f.Negatives, _formatDefault.Negatives);
			}
			_format.ClearClearedProperies();
		}

		/// <summary>
		/// While the sides are linked, the top border style is mirrored to the other three sides.
		/// </summary>
		private void bcmbTop_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (chkUseSame.Checked)
			{
				bcmbRight.SelectedIndex = bcmbLeft.SelectedIndex = bcmbBottom.SelectedIndex = bcmbTop.SelectedIndex;
			}
		}

		/// <summary>
		/// Ignored while init is running. Otherwise the tabs are rebuilt for the new target, and in
		/// graph mode _formatDefault.Clear is called.
		/// </summary>
		private void cmbApplyTo_SelectedIndexChanged(object sender, System.EventArgs e)
		{
            if (_initializing == false)
            {
                this.HideAccordingly();
            }
			if (_initializing == false && _isFormattingAGraph)
			{
				_formatDefault.Clear();
			}
		}
        #endregion

        /// <summary>
        /// Set by init from the contents of the apply combo. It decides which tabs and groups are
        /// shown.
        /// </summary>
        bool _isFormattingAGraph = false;
        /// <summary>
        /// True until the first full init has filled the lists and label texts.
        /// </summary>
        private bool _firstRun = true;
        private FormattableItemsEnum _fie = FormattableItemsEnum.Nothing;
        /// <summary>
        /// True while init loads controls. Handlers for the apply combo and the tabs check it so
        /// that changes made by code are ignored.
        /// </summary>
        private bool _initializing = false;
        /// <summary>
        /// Currency symbol placed in the example rows and negative prefixes; it is emptied whenever
        /// examples are built without currency.
        /// </summary>
        private string _symbol = string.Empty;
        /// <summary>
        /// Last chosen negative-example row, kept so the choice survives rebuilding the list; -1
        /// means none.
        /// </summary>
        private int _examplesSelectedIndex = -1;
        /// <summary>
        /// Last tab position the user chose. HideAccordingly restores it after rebuilding pages. It
        /// is a position, so it may point to a different page once the page set changes.
        /// </summary>
        private int _tabControlLastSelectedIndex = -1;

        #region Tab Visibility
        /// <summary>
        /// Rebuilds the tab set. Graph mode starts from an empty set with the graph tab first, and
        /// other modes drop the graph tab. Font is always present. Number is left out only for the
        /// reference target. Border appears only outside graph mode. Pages that are added back go
        /// to the end, so the tab order can differ from the designer order.
        /// </summary>
        private void HideAccordingly()
        {
            this.SuspendLayout();
            if (tabControl1.TabPages.Contains(tabGraph) == false && _isFormattingAGraph)
            {
                tabControl1.TabPages.Clear();
                tabControl1.TabPages.Add(tabGraph);
            }
            else if (tabControl1.TabPages.Contains(tabGraph) && _isFormattingAGraph == false)
            {
                tabControl1.TabPages.Remove(tabGraph);
            }
            if (tabControl1.TabPages.Contains(tabFont) == false)
            {
                tabControl1.TabPages.Add(tabFont);
            }
            // Assumes the apply combo has a selection, since its text is read directly.
            if (cmbApplyTo.SelectedItem.ToString() == lbl_reference)
            {
                tabControl1.TabPages.Remove(tabNumber);
            }
            else if (tabControl1.TabPages.Contains(tabNumber) == false)
            {
                tabControl1.TabPages.Add(tabNumber);
            }
            if (tabControl1.TabPages.Contains(tabBorder) == false && !_isFormattingAGraph)
            {
                tabControl1.TabPages.Add(tabBorder);
            }
            else if (tabControl1.TabPages.Contains(tabBorder) && _isFormattingAGraph)
            {
                tabControl1.TabPages.Remove(tabBorder);
            }
            // The cell alignment group is hidden for charts and shown for table formatting.
            if (_isFormattingAGraph)
            {
                this.grpCell.Visible = false;
            }
            else
            {
                grpCell.Visible = true;
            }
            if (_tabControlLastSelectedIndex != -1)
            {
                tabControl1.SetSelectedIndex(_tabControlLastSelectedIndex);
            }
            else
            {
                tabControl1.SetSelectedIndex(0);
                _tabControlLastSelectedIndex = tabControl1.SelectedIndex;
            }
            tabControl1.RefreshTabPageHeaders();
            this.ResumeLayout();
        }
        #endregion

        #region Validations
        /// <summary>
        /// Scale must parse both with invariant rules in IsNumeric and as a decimal under the
        /// current culture, and must be above 0. For example, "abc" or an empty box gives the
        /// format error, and "0" gives the range error. Max value is optional; if given, it must
        /// parse as a long, so "2.5" gives the format error and "-3" gives the range error. Each
        /// failure shows its error key and focuses the box.
        /// </summary>
        private bool Validations()
		{
			decimal scale;
			if (!IsNumeric(txtScale.Text) || !decimal.TryParse(txtScale.Text, out scale)) 
			{
				ErrorBox.Show("ERR_SCALE_INVALID_FORMAT");
				txtScale.Focus();
				return false;
			}
			if (scale <= 0)
			{
				ErrorBox.Show("ERR_SCALE_INVALID_RANGE");
				txtScale.Focus();
				return false;
			}

            long maxValue = 0;
            if (txtMaxValue.Text.Trim() != string.Empty)
            {
                if (!IsNumeric(txtMaxValue.Text.Trim()) || !long.TryParse(txtMaxValue.Text.Trim(), out maxValue))
                {
                    ErrorBox.Show("ERR_MAXVALUE_INVALID_FORMAT");
                    txtMaxValue.Focus();
                    return false;
                }
            }
            if (txtMaxValue.Text.Trim() != string.Empty)
            {
                // Max value must be a whole positive number. Text with a fraction was already
                // rejected as an invalid format above.
                if (maxValue <= 0)
                {
                    ErrorBox.Show("ERR_MAXVALUE_INVALID_RANGE");
                    txtMaxValue.Focus();
                    return false;
                }
            }
			return true;
		}

		/// <summary>
		/// Parses with NumberStyles.Any and invariant rules, so text such as "1,000" or "(5)"
		/// counts as numeric; Validations then applies the stricter culture parse.
		/// </summary>
		private bool IsNumeric(string s)
		{
			double outVal;
			if (double.TryParse(s, System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out outVal)) 
			{
				return true;
			}
			else
				return false;
		}
        #endregion

        /// <summary>
        /// Runs in the order validate, SaveValues (which already writes into every list item),
        /// choose the target, raise Apply, then ClearClearedProperies on each item. Listeners
        /// therefore see the items before that reset.
        /// </summary>
        private void btnApply_Click(object sender, System.EventArgs e)
        {
            if (Validations())
            {
                SaveValues();
                if (cmbApplyTo.SelectedItem.ToString() == lbl_all)
                {
                    this.ApplyTo = FormattableItemsEnum.All;
                }
                else if (cmbApplyTo.SelectedItem.ToString() == lbl_column_header)
                {
                    this.ApplyTo = FormattableItemsEnum.ColumnHeader;
                }
                else if (cmbApplyTo.SelectedItem.ToString() == lbl_content)
                {
                    this.ApplyTo = FormattableItemsEnum.Content;
                }
                else if (cmbApplyTo.SelectedItem.ToString() == lbl_row_header)
                {
                    this.ApplyTo = FormattableItemsEnum.RowHeader;
                }
                else if (cmbApplyTo.SelectedItem.ToString() == lbl_selection)
                {
                    this.ApplyTo = FormattableItemsEnum.Selection;
                }
                else if (cmbApplyTo.SelectedItem.ToString() == lbl_axis)
                {
                    this.ApplyTo = FormattableItemsEnum.Axis;
                }
                else if (cmbApplyTo.SelectedItem.ToString() == lbl_bars)
                {
                    this.ApplyTo = FormattableItemsEnum.SeriesIn;
                }
                else if (cmbApplyTo.SelectedItem.ToString() == lbl_reference)
                {
                    this.ApplyTo = FormattableItemsEnum.Reference;
                }
                // Raised only when a handler is attached; the items are still reset afterwards
                // either way.
                if (Apply != null)
                {
                    Apply(_formats, ApplyTo);
                }
                foreach (Format f in _formats)
                {
                    f.ClearClearedProperies();
                }
            }
        }

        /// <summary>
        /// Only tab changes made outside init are remembered. That keeps the tab rebuilding in init
        /// from replacing the user's last choice.
        /// </summary>
        private void tabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (_initializing == false)
            {
                _tabControlLastSelectedIndex = tabControl1.SelectedIndex;
            }
        }

        /// <summary>
        /// Signature of the Apply event: the edited format list and the target chosen in the apply
        /// combo.
        /// </summary>
        public delegate void ApplyDelegate(ArrayList Formats, FormattableItemsEnum fie);
    }
}
