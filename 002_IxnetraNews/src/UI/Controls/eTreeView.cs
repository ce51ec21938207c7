/*
 * Shows a dimension's member hierarchy as a tree flattened into an owner-drawn ListBox, where each
 * row is an eTreeViewItem holding a Member and a depth Level. A row's descendants are the unbroken
 * run of deeper rows right after it. Expanding inserts the member's Children right after the row,
 * collapsing removes that run, and a row counts as expanded only when the next row is exactly one
 * level deeper. Expander clicks, double clicks and the plus, minus and arrow keys all go through
 * SetExpanded, which raises the Before and after events around the change. Renaming lays a
 * borderless TextBox inside a Panel over the row's text area. StartEdit blanks the member's name
 * while editing, EndEditing writes a name back, and the first committed rename clones the
 * Dimension and rebinds rows to the clone before Edited is raised.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

using Ixnetra.News.Olap.Helper;

namespace Ixnetra.News.UI.Controls
{
	public partial class eTreeView : ListBox
	{
		#region Events
		public event ItemHandler Expanded;
		public event ItemHandler Collapsed;
		public event ItemHandler BeforeExpand;
		public event ItemHandler BeforeCollapse;
		public event ItemHandlerEdit Edited;
		#endregion

		#region Fields
		private System.Boolean _AllowEdit;
		/// <summary>
		/// Becomes true once ForceDimensionClone has swapped in a copy of the dimension; assigning
		/// Dimension resets it, so the next committed rename clones again.
		/// </summary>
		private bool isDimensionCloned;
		private System.Boolean _UseImages;
		private Dimension _Dimension;
		private Icon _ImageDefault;
		private Icon _ImageMemoryMember;
		private Icon _ImageGroupMember;
		private Icon _ImageCalculatedMember;		
		private Icon _ImageCrossMember;
		private Icon _ImageShadowMember;
		private TextBox backupTextbox;
		private Panel backupTextboxPanel;
		/// <summary>
		/// Member name saved when editing starts. EndEditing writes it back, so a cancelled edit
		/// restores the old name, while CompleteEditing first replaces it with the trimmed new
		/// text.
		/// </summary>
		private String backupText;
		/// <summary>
		/// List index of the row being edited; every editing handler and the overlay sizing use
		/// this row.
		/// </summary>
		private int backupCurrent;
		/// <summary>
		/// True between StartEdit and EndEditing; it blocks a second StartEdit and makes the
		/// textbox handlers do nothing after editing ends.
		/// </summary>
		private bool backupIsEditing;
		#endregion 

		#region Properties		

		[Browsable(true)]
		public bool AllowEdit
		{
			get{ return _AllowEdit; }
			set{ _AllowEdit = value; }
		}

		public bool UseImages
		{
			get{ return _UseImages; }
			set{ _UseImages = value; }
		}

		public bool IsEditing
		{
			get{ return backupIsEditing; }
		}

		public Dimension Dimension
		{
			get{ return _Dimension; }
			set{ _Dimension = value; isDimensionCloned = false; }
		}

		public Icon ImageDefault
		{
			get{ return _ImageDefault; }
			set{ _ImageDefault = value; }
		}

		public Icon ImageMemoryMember
		{
			get{ return _ImageMemoryMember; }
			set{ _ImageMemoryMember = value; }
		}
		
		public Icon ImageCalculatedMember
		{
			get{ return _ImageCalculatedMember; }
			set{ _ImageCalculatedMember = value; }
		}

		public Icon ImageGroupMember
		{
			get{ return _ImageGroupMember; }
			set{ _ImageGroupMember = value; }
		}

		public Icon ImageCrossMember
		{
			get{ return _ImageCrossMember; }
			set{ _ImageCrossMember = value; }
		}

		public Icon ImageShadowMember
		{
			get{ return _ImageShadowMember; }
			set{ _ImageShadowMember = value; }
		}
		#endregion 


		#region Implementation

		/// <summary>
		/// Display text is the member name passed through TextEncoding.Decode, while the editing
		/// code reads and writes the raw Name.
		/// </summary>
		private String GetItemText(int ListIndex)
		{
			eTreeViewItem item = this[ListIndex];
			return TextEncoding.Decode(item.Member.Name);
		}

		private Icon GetItemImage(int ListIndex)
		{
			eTreeViewItem item = this[ListIndex];			
			return GetMemberImage(item.Member);
		}

		/// <summary>
		/// Calculated members prefer the cross-reference icon, then the group icon, then the plain
		/// calculated icon. Base and derived members share one icon, and null members and unlisted
		/// types fall back to ImageDefault.
		/// </summary>
		private Icon GetMemberImage(Member member)
		{
			if (member == null)
				return _ImageDefault;

			switch (member.MemberType)
			{
				case MemberType.CalculatedMember:
					if (((CalculatedMember)member).IsCrossReference)
						return _ImageCrossMember;
					else
						if (((CalculatedMember)member).IsGroup)
							return _ImageGroupMember;
						else
							return _ImageCalculatedMember;
				case MemberType.BaseMember:
				case MemberType.DerivedMember:
					return _ImageMemoryMember;					
				case MemberType.ShadowMember:
					return _ImageShadowMember;					
				default:
					return _ImageDefault;
			}
		}

		/// <summary>
		/// Repaints both the old and the new selected row so the focus rectangle, drawn only on
		/// prevSelectionIndex, follows the selection; the bounds check skips an old index that no
		/// longer exists after a collapse.
		/// </summary>
		protected override void OnSelectedIndexChanged(EventArgs e)
		{
			if (prevSelectionIndex != -1 && prevSelectionIndex < Items.Count)
				Invalidate(GetItemRectangle(prevSelectionIndex));

			prevSelectionIndex = SelectedIndex;

			if (prevSelectionIndex != -1)
				Invalidate(GetItemRectangle(prevSelectionIndex));
			
			base.OnSelectedIndexChanged (e);
		}

		/// <summary>
		/// Ignores the event's Graphics and bounds and repaints through DrawItemByIndex, which
		/// StartEdit also calls directly.
		/// </summary>
		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			DrawItemByIndex(e.Index);
		}

		/// <summary>
		/// Last selected index, or -1 for none; DrawItemByIndex draws the focus rectangle only on
		/// this row.
		/// </summary>
		private int prevSelectionIndex = -1;

		/// <summary>
		/// Paints one row with its own Graphics from CreateGraphics. The whole row is cleared to
		/// the window colour and the text area is filled with the selection colour, then the
		/// expander box, optional icon and text are drawn.
		/// </summary>
		private void DrawItemByIndex (int index)
		{
			if (index == -1 || index >= Items.Count) return;

			Rectangle totalRect = GetItemRectangle(index);
			Graphics g = CreateGraphics();
			eTreeViewItem item = this[index];
			// Dibujo los rectangulos
			String text = GetItemText(index);
			Rectangle expanderRectangle, imageRectangle, textRectangle;
			GetItemRectangles(index, text, out expanderRectangle, out imageRectangle, out textRectangle, g);

			// arreglo topes inferiores.
			if (textRectangle.Y < totalRect.Y)
				textRectangle.Y = totalRect.Y;

			// Centres the text vertically: a 16-pixel row with 13-pixel text gives (16-13+1)/2 = 2
			// pixels of top offset, and the text area grows to the full row height.
			int adjustmentYPixels = 0;

			if (textRectangle.Height < totalRect.Height)
			{
				adjustmentYPixels = ((totalRect.Height - textRectangle.Height + 1) / 2);
				textRectangle.Height = totalRect.Height;				
			}

			// Defino colores de fuente y fondo
			Color foreColor, backColor;
			// Colours follow the item's own Selected flag, which SetSelected sets, not the ListBox
			// selection.
			if (!GetSelected(index)) 
			{
				foreColor = SystemColors.WindowText;
				backColor = SystemColors.Window;
			}
			else 
			{
				foreColor = SystemColors.HighlightText;
				backColor = SystemColors.Highlight;
			}

			// Pinto el item de color de fondo
			g.FillRectangle(SystemBrushes.Window,totalRect);
			SolidBrush backBrush = new SolidBrush(backColor);
			g.FillRectangle(backBrush,textRectangle);
			backBrush.Dispose();

			// Parte posterior: Imagen del +/-
			if ( (item.Member.Children!=null) && (item.Member.Children.Count>0))
			{
				g.DrawRectangle(Pens.Gray,expanderRectangle.X+4,expanderRectangle.Y+4,8,8);
				g.DrawLine(Pens.Black,expanderRectangle.X+4+2,expanderRectangle.Y+4+4,expanderRectangle.X+4+6,expanderRectangle.Y+4+4);
				if (!GetExpanded(index))
					g.DrawLine(Pens.Black,expanderRectangle.X+4+4,expanderRectangle.Y+4+2,expanderRectangle.X+4+4,expanderRectangle.Y+4+6);
			}

			// Parte media: Imagen bitmap
			if (UseImages)
			{
				Icon image = GetItemImage(index);
				if ( image !=null)	
					g.DrawIcon(image,imageRectangle.X-1,imageRectangle.Y);
			}

			// Parte frontal: Item a mostrar
			StringFormat sf = StringFormat.GenericDefault;
			// Long names are cut at a word with an ellipsis, and '&' prints as itself instead of
			// marking a hotkey.
			sf.Trimming = StringTrimming.EllipsisWord;
			sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None;

			// A bold item gets a new bold font that is disposed after drawing; otherwise the
			// control's own Font is used, and it is left undisposed.
			Font font = null;
			if (item.Bold)
			{
				FontStyle style = Font.Style | FontStyle.Bold;
				font = new Font(Font.FontFamily,Font.Size,style);
			} 
			else
			{
				font = Font;
			}

			SolidBrush foreBrush = new SolidBrush(foreColor);
			g.DrawString(text,
				font,
				foreBrush,
				new Rectangle(textRectangle.X,textRectangle.Y +adjustmentYPixels,
				textRectangle.Width,textRectangle.Height - adjustmentYPixels));	

			// focus rectangle
			if (index == prevSelectionIndex)
				ControlPaint.DrawFocusRectangle(g,textRectangle,foreColor,backColor);

			foreBrush.Dispose();
			if (item.Bold)
				font.Dispose();
			g.Dispose();
				
		}

		public eTreeView(): base()
		{
			_AllowEdit = false;
			isDimensionCloned = false;
			_UseImages = false;
			prevSelectionIndex = -1;
			backupIsEditing = false;

			// Row height is the measured height of one character in the control font, raised to at
			// least 16 pixels.
			ItemHeight = (int) CreateGraphics().MeasureString(".",Font).Height;
			if (ItemHeight < 16)
				ItemHeight = 16;

			// OwnerDrawFixed gives every row ItemHeight and sends painting through OnDrawItem.
			DrawMode=DrawMode.OwnerDrawFixed;
		}

		#region Events retransmission

		/// <summary>
		/// Scans rows from TopIndex for the one under the cursor. A click inside its expander
		/// toggles expansion and is swallowed; any other click goes on to normal ListBox handling.
		/// </summary>
		protected override void OnMouseDown (MouseEventArgs e)
		{
			bool event_handled = false;

			for (int i=TopIndex;i<Items.Count; i++)
				if (GetItemRectangle (i).Contains(e.X,e.Y))
				{
					eTreeViewItem item = this[i];
					String text = GetItemText(i);
					Rectangle expanderRectangle, imageRectangle, textRectangle;
					GetItemRectangles(i, text, out expanderRectangle, out imageRectangle, out textRectangle, null);
				
					if (!expanderRectangle.Contains(e.X,e.Y))
						break;

					SetExpanded(i, !GetExpanded(i));
					event_handled = true;
					break;
				}
			
			if (!event_handled)
				base.OnMouseDown (e);
		}

		/// <summary>
		/// Inserts the dimension's root at index 0 as a single level-0 row without clearing
		/// existing rows. With a null Root, AddChildrenOf gets null and nothing is added.
		/// </summary>
		public void InitializaTree()
		{
			ArrayList children = null;

			if (Dimension.Root != null)
			{
				children = new ArrayList();
				children.Add(Dimension.Root);
			}

			AddChildrenOf(-1,children);
		}

		protected override void OnDoubleClick(EventArgs e)
		{
			if (SelectedIndex == -1) return;

			bool expanded = GetExpanded(SelectedIndex);
			SetExpanded(SelectedIndex, !expanded);
			base.OnDoubleClick(e);
		}

		#endregion

		#region Manejo de items internos

		public Member GetMemberByIndex(int ListIndex)
		{
			return this[ListIndex].Member;
		}

		/// <summary>
		/// Counts rows whose own Selected flag is set, apart from the ListBox's SelectedIndex.
		/// </summary>
		public int GetQSelectedItems()
		{
			int qSelectedItems = 0;
			for (int i=0;i<this.Items.Count; i++)
			{
				if (this[i].Selected) qSelectedItems++;
			}
			return qSelectedItems;
		}

		public bool GetSelected(int ListIndex)
		{
			return this[ListIndex].Selected;
		}		

		public void SetSelected(int ListIndex, bool Value)
		{
			// Leaves unchanged values alone, so only a real change repaints the row.
			if (this[ListIndex].Selected == Value) return;
			this[ListIndex].Selected = Value;
			Invalidate(GetItemRectangle(ListIndex));
		}

		/// <summary>
		/// Linear search by member ID. With nParent -1 it starts at row 0, otherwise at the parent
		/// row itself. With descendantsOnly it stops at the parent's last descendant: a parent at 3
		/// with descendants at 4-6 searches rows 3-6.
		/// </summary>
		private int internalGetIndexByMember(Member m, int nParent,bool descendantsOnly)
		{
			int startIndex = 0;
			if (nParent > -1)
				startIndex = nParent;

			int lastIndex = this.Items.Count - 1;
			if (descendantsOnly)
				lastIndex = GetLastDescendantIndex(nParent);

			for (int i=startIndex; i<= lastIndex; i++)
				if (this[i].Member.ID == m.ID)
					return i;
			return -1;
		}

		/// <summary>
		/// Deletes row n and the unbroken run of deeper rows after it; the first row at the same or
		/// a shallower level stops the loop.
		/// </summary>
		public void RemoveItemAndChildren (int n)
		{
			int myLevel = this[n].Level;

			while (n < Items.Count - 1 && this[n+1].Level > myLevel)
				Items.RemoveAt(n+1);

			Items.RemoveAt(n);
		}
		

		/// <summary>
		/// Returns the row of a member already listed. Otherwise it builds the ancestor chain
		/// root-first and walks it through PoneMemberEnTree, which expands each ancestor so the
		/// next one gets a row. The walk returns -1 as soon as a step fails.
		/// </summary>
		public int GetIndexByMember(Member m)
		{
			int n = internalGetIndexByMember(m,-1, false);
			if (n != -1)
				return n;

			ArrayList parents = new ArrayList();

			Member temp = m;
			parents.Add(m);
			// m ends up in the chain twice, once from the Add and once as the loop's first insert.
			// The extra last step just finds m's own row, because the descendant search starts at
			// the parent row itself.
			while (temp != null) 
			{
				parents.Insert(0,temp);
				temp = temp.Parent;
			}

			int index = -1;
			for (int i=0;i<parents.Count; i++)
			{				
				index = PoneMemberEnTree((Member)parents[i],index);
				if (index == -1) break;
			}
			return index;
		}
		
		#endregion

		#region Refresh

		protected override void OnMouseLeave(EventArgs e)
		{						
			base.OnMouseLeave (e);
		}


		/// <summary>
		/// Makes sure the member's parent is listed and expanded so the member gets a row; the
		/// found index is discarded.
		/// </summary>
		public void RefreshByMember (Member member)
		{
			int index;
			// Buscar el padre de member
			if (member.Parent == null)
				index = -1;
			else
				index = GetIndexByMember(member.Parent);

			PoneMemberEnTree(member,index);
		}

		/// <summary>
		/// With no parent row it only searches the whole list. Otherwise it searches the parent's
		/// rows, expands the parent when the member is missing, and searches again. Expand does
		/// nothing on an already expanded parent, so -1 can still come back.
		/// </summary>
		private int PoneMemberEnTree(Member member,int indexParent)
		{
			if (indexParent == -1)
				return internalGetIndexByMember(member, indexParent, false);
			
			int index = internalGetIndexByMember(member,indexParent,true);
			if (index == -1)
				Expand(indexParent);

			index = internalGetIndexByMember(member,indexParent,true);
			return index;
		}

		/// <summary>
		/// Collapsing row i removes its descendants, so the shrinking list leaves only rows at the
		/// top level for the loop to visit.
		/// </summary>
		public void CollapseAll()
		{
			if (this.Items.Count > 0)
			{
				int i = 0;
				while (i < Items.Count)
					Collapse(i++); 
			}
		}

		/// <summary>
		/// Expanding row i inserts its children right after it, and the growing Items.Count lets
		/// the loop reach and expand them as well, so the whole hierarchy opens.
		/// </summary>
		public void ExpandAll()
		{
			if (this.Items.Count > 0)
			{
				for (int i = 0; i < Items.Count; i++)
					Expand(i); 
			}
		}

		/// <summary>
		/// Inserts a row for child one level below its parent's row: before next's row when next is
		/// found, else after the parent's last descendant, else at the end. A child without a
		/// parent gets level 0.
		/// </summary>
		public void AddChildrenBefore(Member child, Member next)
		{
			int index = -1;		// Indice siguiente al elemento
			int level = -1;		// Nivel
			int nIdxChild = -1;
			if (next != null)
			{
				index = GetIndexByMember(next);
				if (index == -1)		// Refrescar arbol y de nuevo
				{
					RefreshByMember(next);
				}
				index = GetIndexByMember(next);
			}
			// Buscar el padre de child
			if (child.Parent != null)
			{
				nIdxChild = GetIndexByMember(child.Parent);
				level = this[nIdxChild].Level;
			}
			if (index == -1 && nIdxChild != -1)
				index = GetLastDescendantIndex(nIdxChild) + 1;
			if (index == -1)
				index = this.Items.Count;

			eTreeViewItem eItem = new eTreeViewItem();
			eItem.Member = child;
			eItem.Level = level + 1;
			eItem.Selected = false;
			this.Items.Insert(index,eItem);
		}

		/// <summary>
		/// Inserts children in list order right after ListIndex, one level deeper, and shifts later
		/// rows down; ListIndex -1 inserts at the top as level 0.
		/// </summary>
		private void AddChildrenOf(int ListIndex, ArrayList children)
		{					
			if (children == null)
				return;

			// Buscar el nivel del padre
			int level = -1;
			if (ListIndex > -1)
			{
				level = this[ListIndex].Level;
			}

			int childLevel = level + 1;
			for (int i=0; i< children.Count; i++)
			{
				// Construir un nuevo eTreeviewItem
				eTreeViewItem eItem = new eTreeViewItem();
				eItem.Member = (Member) children[i];
				eItem.Level = childLevel;
				eItem.Selected = false;
				this.Items.Insert(ListIndex+1+i,eItem);					
			}
		}
				

		public int GetChildrenCount(int ListIndex)
		{
			int children,descendant;
			GetChildrenAndDescendat(ListIndex,out children, out descendant);
			return children;
		}

		public int GetLastDescendantIndex(int ListIndex)
		{
			int children,descendant;
			GetChildrenAndDescendat(ListIndex,out children, out descendant);
			return descendant;
		}

		public eTreeViewItem this[int n]
		{
			get
			{
				return (eTreeViewItem)Items[n];
			}
		}

		/// <summary>
		/// Children counts the unbroken deeper rows after ListIndex, which covers every visible
		/// descendant, and Descedant is the last of them. Example: a level-1 row at 2 followed by
		/// levels 2, 3, 1 gives Children 2 and Descedant 4, and a row with no deeper rows gives 0
		/// and its own index.
		/// </summary>
		private void GetChildrenAndDescendat(int ListIndex, out int Children, out int Descedant)
		{
			Children = 0;
			int level = this[ListIndex].Level;
			int index = ListIndex + 1;

			for (; (index < Items.Count) && (this[index].Level > level);index++)
				Children ++;

			Descedant = index - 1;
		}

		#endregion
		#region Expandir o colapsar

		/// <summary>
		/// Minus and Left collapse, Plus and Right expand. e.Handled stays false when the row is
		/// already in that state or when expanding added nothing. F2 starts editing only when
		/// AllowEdit is set, and the base handler always runs afterwards.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (SelectedIndex == -1)
			{
				base.OnKeyDown (e);
				return ;
			}
			switch (e.KeyCode)
			{
				case Keys.Subtract:
				case Keys.Left:
					if (!GetExpanded(SelectedIndex))
						break;
					SetExpanded(SelectedIndex, false);
					e.Handled = true;
					break;

				case Keys.Add:
				case Keys.Right:
					if (GetExpanded(SelectedIndex))
						break;
					SetExpanded(SelectedIndex, true);
					if (!GetExpanded(SelectedIndex))
						break;
					// forward event to next handler if required
					e.Handled = true;
					break;

				case Keys.F2:
					if (AllowEdit)
						StartEdit();
					break;
			}

			base.OnKeyDown (e);
		}

		#endregion
		#region Nombres y editar

		/// <summary>
		/// Does nothing while editing or when nothing is selected. It scrolls the row into view if
		/// its text lies outside the client area, saves and blanks the name so the redraw leaves
		/// the row empty under the overlay, then places the bordered panel 2 pixels left of and 1
		/// pixel above the text area and focuses the textbox.
		/// </summary>
		public void StartEdit()
		{
			if (backupIsEditing) return;
			if (SelectedIndex == -1) return;
			try
			{
				int index = SelectedIndex;
				Rectangle textRectangle = GetItemTextRectangle(index);

				if (textRectangle.Bottom < ClientRectangle.Top || textRectangle.Top > ClientRectangle.Bottom)
				{
					BringIntoView(index);
					textRectangle = GetItemTextRectangle(index);
				}

				backupCurrent = index;
				backupText = this[index].Member.Name;
				backupIsEditing = true;
				this[index].Member.SaveFullId();
				this[index].Member.Name = "";

				DrawItemByIndex(index);

				backupTextbox = new TextBox();
				backupTextbox.Height = textRectangle.Height ;
				backupTextbox.Font = Font;
				backupTextbox.MaxLength = 256;
				backupTextbox.SelectionStart = 0;
				backupTextbox.SelectionLength = backupText.Length;
				backupTextbox.BorderStyle = BorderStyle.None;			

				backupTextboxPanel = new Panel();
				backupTextboxPanel.Height = textRectangle.Height + 2;
				backupTextboxPanel.BackColor = backupTextbox.BackColor;
				backupTextboxPanel.BorderStyle = BorderStyle.FixedSingle;

				backupTextbox.LostFocus +=new EventHandler(backupTextbox_LostFocus);
				backupTextbox.KeyDown +=new KeyEventHandler(backupTextbox_KeyDown);
				backupTextbox.TextChanged +=new EventHandler(backupTextbox_TextChanged);

				// Text is set after TextChanged is attached, so the handler sizes the panel to the
				// starting name.
				backupTextbox.Text = backupText;

				backupTextboxPanel.Controls.Add(backupTextbox);
				Controls.Add(backupTextboxPanel);

				backupTextboxPanel.Left = textRectangle.Left - 2;
				backupTextboxPanel.Top = textRectangle.Top - 1;
				backupTextbox.Left = 4;
				backupTextbox.Top = 1;
				backupTextbox.Focus();
			}
			catch (Exception e)
			{
				ErrorBox.Show(e);
			}
		}	

		/// <summary>
		/// Blank or whitespace-only text leaves the name unchanged. On the first rename after
		/// Dimension is set, the old name is put back before cloning. Edited then gets the row
		/// index and the trimmed text, which becomes what EndEditing writes to the row's member
		/// after rebinding.
		/// </summary>
		public void CompleteEditing()
		{
			if (!backupIsEditing) return;

			if (backupTextbox.Text.Trim().Length > 0)
			{
				if (!isDimensionCloned)
				{
					this[backupCurrent].Member.Name = backupText;
					ForceDimensionClone();
				}

				String s = backupTextbox.Text.Trim();
				if (Edited != null)
					Edited(this,backupCurrent,s);
				backupText = s;
			}
			EndEditing();
		}

		/// <summary>
		/// Escape comes here directly, so backupText is still the old name and the rename is
		/// dropped.
		/// </summary>
		public void EndEditing ()
		{
			if (!backupIsEditing) return;

			backupIsEditing = false;
			this[this.backupCurrent].Member.Name = backupText;
			if (backupText != null)
			{
				Controls.Remove(backupTextboxPanel);
				backupTextboxPanel.Controls.Remove(backupTextbox);
				backupTextbox.LostFocus -=new EventHandler(backupTextbox_LostFocus);
				backupTextbox.KeyDown -=new KeyEventHandler(backupTextbox_KeyDown);
				backupTextbox.TextChanged -=new EventHandler(backupTextbox_TextChanged);
			}
			backupTextbox = null;
			backupTextboxPanel = null;
		}

		#endregion

		#region Manejo de expansión y colapso

		public void Expand (int ListIndex) { SetExpanded(ListIndex,true); }

		public void Collapse (int ListIndex) { SetExpanded(ListIndex,false); }

		public bool IsExpanded (int ListIndex) { return GetExpanded(ListIndex); }

		/// <summary>
		/// The last row is never expanded, and a row that has children but no deeper row right
		/// after it reads as collapsed.
		/// </summary>
		private bool GetExpanded(int ListIndex)
		{
			if (ListIndex == Items.Count - 1) return false;
			return (this[ListIndex].Level == this[ListIndex+1].Level - 1);
		}
		
		/// <summary>
		/// Does nothing when the row is already in the requested state. Expanding a member with no
		/// children raises no events, while collapsing always raises both collapse events around
		/// removing the deeper rows.
		/// </summary>
		private void SetExpanded(int ListIndex, bool value)
		{
			if (value == GetExpanded(ListIndex))
				return;

			if (value == true)
			{
				ArrayList children = this[ListIndex].Member.Children;
				if ((children != null)  && (children.Count > 0))
				{
					OnBeforeExpand(ListIndex);
					AddChildrenOf(ListIndex, children); 
					OnExpanded(ListIndex);
				}
			}
			else
			{
				OnBeforeCollapse(ListIndex);
				int myLevel = this[ListIndex].Level;
				while (ListIndex + 1 < Items.Count && this[ListIndex + 1].Level > myLevel)
					Items.RemoveAt(ListIndex + 1);
				OnCollapsed(ListIndex);
			}
		}

		#endregion
		#region Events
		
		protected void OnBeforeExpand(int ListIndex)
		{
			if (BeforeExpand != null)
				BeforeExpand(this ,ListIndex);
		}

		protected void OnBeforeCollapse(int ListIndex)
		{
			if (BeforeCollapse != null)
				BeforeCollapse(this ,ListIndex);
		}

		protected void OnExpanded (int ListIndex)
		{
			if (Expanded != null)
				Expanded (this, ListIndex);
		}

		protected void OnCollapsed (int ListIndex)
		{
			if (Collapsed != null)
				Collapsed (this, ListIndex);
		}

		#endregion

		#region Otros métodos útiles

		/// <summary>
		/// Invalidates the whole control, not just the changed row.
		/// </summary>
		public void SetBold (int ListIndex, bool Value)
		{
			this[ListIndex].Bold = Value;
			Invalidate();
		}

		/// <summary>
		/// Scrolls so the row becomes the top visible one; any exception from setting TopIndex is
		/// swallowed.
		/// </summary>
		public void BringIntoView(int ListIndex)
		{
			try
			{
				TopIndex = ListIndex;
			}
			catch
			{}
		}
		#endregion

		#region GetItemTextRectangle
		public Rectangle GetItemTextRectangle(int ListIndex)
		{
			eTreeViewItem item = this[ListIndex];
			String text = GetItemText(ListIndex);
			Rectangle expanderRectangle, imageRectangle, textRectangle;
			GetItemRectangles(ListIndex, text, out expanderRectangle, out imageRectangle, out textRectangle, null);
			return textRectangle;
		}
		
		#endregion
		#endregion

		#region backupTextbox editing
		private void backupTextbox_LostFocus(object sender, System.EventArgs e)
		{
			if (backupIsEditing)
				CompleteEditing();
		}

		private void backupTextbox_KeyDown(object sender, KeyEventArgs e)
		{
			if (backupIsEditing)
			{
				switch (e.KeyCode ) 
				{
					case Keys.Escape:
						EndEditing ();
						break;
					case Keys.Enter:
						CompleteEditing ();
						break;
					case Keys.Tab:						
						e.Handled = true;
						break;
				}
			}
		}	

		/// <summary>
		/// Sizes the overlay to the measured text width plus 12 pixels. When backupText's length
		/// plus that width exceeds the row width, the width becomes |rowWidth - backupText.Length|:
		/// a 200-pixel row, a 10-character old name and a 195-pixel measure give 10+207 &gt; 200,
		/// so the width is 190.
		/// </summary>
		private void backupTextbox_TextChanged(object sender, System.EventArgs e)
		{
			Graphics g = backupTextbox.CreateGraphics();
			SizeF size = g.MeasureString(backupTextbox.Text,backupTextbox.Font);

			int maxWidth = (int)size.Width + 12;
			int limit = GetItemRectangle(this.backupCurrent).Width;
						
			if ((backupText.Length + maxWidth) > limit)
				maxWidth = Math.Abs(limit - this.backupText.Length);

			backupTextboxPanel.Width = maxWidth;
			backupTextbox.Width = backupTextboxPanel.Width;
		}
		#endregion

		/// <summary>
		/// Runs once per assigned Dimension: it clones it, gives the clone a new FullCube holding
		/// only it, rebinds rows from row 0 against the clone's root, then swaps _Dimension.
		/// </summary>
		public void ForceDimensionClone ()
		{
			if (!isDimensionCloned)
			{
				Dimension newDim = _Dimension.Clone();
				FullCube temp = new FullCube();
				temp.Dimensions.Add(newDim);
				newDim.Cube = temp;

				int index = 0;
				RebindMembersToDimensionRecursive(ref index, newDim.Root);
				_Dimension = newDim;
				isDimensionCloned = true;
			}
		}

		/// <summary>
		/// Walks the clone depth-first in row order, giving each row its clone member and recursing
		/// into children while the next row's ID matches. A collapsed member's next row is a
		/// sibling, so its children are skipped, and rows the walk never reaches keep their old
		/// members.
		/// </summary>
		private void RebindMembersToDimensionRecursive(ref int index, Member member)
		{
			this[index++].Member = member;
			
			if (index >= Items.Count)
				return;
			
			if (member.Children == null)
				return;

			int i;
			for (i=0;i < member.Children.Count; i++)
			{
				if (((Member)member.Children[i]).ID != this[index].Member.ID) break;
				RebindMembersToDimensionRecursive (ref index, (Member) member.Children[i]);
				if (index >= Items.Count) return;
			}
		}
	}

	#region eTreeViewItem

	/// <summary>
	/// One row: Level is its depth with the root row at 0, Selected is the tree's own selection
	/// flag used for colouring, and Bold switches drawing to a bold font.
	/// </summary>
	public class eTreeViewItem
	{		
		public Member Member;
		public int Level;
		public bool Selected;
		public bool Bold;
	}
	#endregion
}
