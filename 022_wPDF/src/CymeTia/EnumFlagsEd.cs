/*
 * Edits a flags-style enum property in a design-time property grid through a drop-down checklist.
 * EditValue builds a panel with a CheckedListBox and a description label. It fills the list with
 * one CheckItem per nonzero enum member and pre-checks those that share a bit with the current
 * value. It then blocks in DropDownControl until the drop-down closes and ORs the checked members
 * into the new value. While the list is open, the mouse handlers record the hovered member in the
 * CheckParent that all items share, which drives both the hint text and the marker that
 * CheckItem.ToString appends.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using System.Reflection;
using System.Diagnostics;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Windows.Forms.Design;
namespace CymeTia
{
    class Debug
    {
	    public static void ShowMessage(string Text) {
	    }
    }

    class EnumFlagsEd: System.Drawing.Design.UITypeEditor 
    {		
	    /// <summary>
	    /// Filled from the provider on each EditValue call and stays null until the first one.
	    /// </summary>
	    System.Windows.Forms.Design.IWindowsFormsEditorService edSvc = null;
	    System.Windows.Forms.Panel listpanel;
	    System.Windows.Forms.CheckedListBox checklist;
	    System.Windows.Forms.Label description;
	
	    // using a class instead of struct for reference 
	    CheckParent allparent;

	    class CheckParent
    	{
	    	/// <summary>
	    	/// 0 can mean "nothing hovered" because members with value 0 are never turned into
	    	/// items.
	    	/// </summary>
	    	internal int sel_value;
	    }

	    // store Enum fields
	    class CheckItem
	    {
		    CheckParent parent;
		
		    internal string str;
		    internal string hint;
		    internal int value;
		    public CheckItem(CheckParent parent,string str,int value,string hint) {
			    this.parent=parent;
			    this.str=str;
			    this.hint=hint;
			    this.value=value;
			    }

		    public override string ToString(){
			    // Marks the hovered item, e.g. a member with value 4 shows as "Name <--" while
			    // sel_value is 4; any other item with the same value is marked as well.
			    if (parent.sel_value==value) return str+" <--";
			    return str;
			    }
	    }
	    public EnumFlagsEd(){}

	    /// <summary>
	    /// Default label text, restored when the mouse leaves the list; EditValue sets it to a line
	    /// naming the enum type.
	    /// </summary>
	    string org_description="";
	    /// <summary>
	    /// Keeps the list on top and a 49-pixel label along the bottom: for the initial 248x248
	    /// panel the list is 246x198 and the label starts at y=200. The label starts at x=-1 and
	    /// spans the full width, so its border overlaps the panel's border.
	    /// </summary>
	    private void listpanel_OnSizeChanged(object sender, System.EventArgs e)
	    {
		    checklist.SetBounds(1,1,listpanel.Width-2,listpanel.Height-50);
		    description.SetBounds(-1,listpanel.Height-48,listpanel.Width,49);
	    }

	    private void checklist_OnMouseMoved(object sender, System.Windows.Forms.MouseEventArgs e)
	    {
		    // IndexFromPoint returns a negative index when the pointer is below the last item,
		    // which gives val=0 and clears the marker.
		    int idx=checklist.IndexFromPoint(e.X,e.Y);
		    int val;
		    if (idx>=0) {
			    val=((CheckItem)checklist.Items[idx]).value;
			    description.Text=((CheckItem)checklist.Items[idx]).hint;
		        } else {
			    val=0;
		        }
		    // SelectedIndex is assigned only when the hovered value changes, so moving within one
		    // item does not reassign it on every mouse event.
		    if (allparent.sel_value!=val) {
			    allparent.sel_value=val;
			    checklist.SelectedIndex=idx;
		        }
	        }

	    /// <summary>
	    /// Puts the type line back in the label and drops the hover selection, so no item keeps the
	    /// marker after the pointer leaves.
	    /// </summary>
	    private void checklist_OnMouseLeave(object sender, System.EventArgs e) {
		    description.Text=org_description;
		    if (allparent.sel_value!=0) {
			    allparent.sel_value=0;
			    checklist.SelectedIndex=-1;
		        }
	        }
	
	    public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
	    {
		    // DropDown makes the grid show an arrow button that opens the control passed to
		    // DropDownControl in EditValue.
		    return UITypeEditorEditStyle.DropDown;
	    }

	    public override object EditValue(
		    ITypeDescriptorContext context, 
		    IServiceProvider provider, 
		    object value)
	    {
		    // Without a context instance, a provider or the editor service, the final return hands
		    // back the value unchanged.
		    if ((context != null) && (context.Instance != null) && (provider != null))
		    {
			    edSvc =
				    (System.Windows.Forms.Design.IWindowsFormsEditorService)
				    provider.GetService(typeof(System.Windows.Forms.Design.IWindowsFormsEditorService));

			    if (edSvc != null)
			    {

				    // A fresh CheckParent and fresh controls are built on each call, so nothing
				    // from an earlier edit survives except edSvc and org_description, and both are
				    // reassigned below.
				    allparent=new CheckParent();

				    listpanel = new Panel();
				    checklist = new CheckedListBox();
				    description = new Label();

				    listpanel.SuspendLayout();
				    listpanel.BorderStyle=BorderStyle.FixedSingle;
				    listpanel.Controls.AddRange(new Control[] { description,checklist});
				    listpanel.Size = new System.Drawing.Size(248, 248);
				    listpanel.SizeChanged+=new EventHandler(listpanel_OnSizeChanged);
				
				    checklist.BorderStyle = System.Windows.Forms.BorderStyle.None;
				    checklist.CheckOnClick = true;
                    checklist.MouseMove+=new MouseEventHandler(checklist_OnMouseMoved);
				    checklist.MouseLeave+= new EventHandler(checklist_OnMouseLeave);

				    description.BorderStyle = BorderStyle.FixedSingle;
				    description.BackColor=SystemColors.Control;
				
				    
				    description.Font = new Font("Microsoft Sans Serif", 7.8f, FontStyle.Bold, GraphicsUnit.Point, ((System.Byte)(0)));
				    
				    description.TextAlign=ContentAlignment.BottomLeft;
				    // Called directly with a null EventArgs to lay out the children before any
				    // size change happens; the handler ignores both arguments.
				    listpanel_OnSizeChanged(listpanel,null);
				    listpanel.ResumeLayout(false);

				    // cnt starts at 1 so the height reserves one row beyond the items; members
				    // with value 0 are skipped and not counted.
				    int cnt=1;
				    foreach (string str in  Enum.GetNames(context.PropertyDescriptor.PropertyType)) {
					    object gettyp_o=Enum.Parse(context.PropertyDescriptor.PropertyType,str);
					    int ival=(int)Convert.ChangeType(gettyp_o,typeof(int));
					    if (ival!=0) {
						    cnt++;
						    FieldInfo fi = context.PropertyDescriptor.PropertyType.GetField(str);
						    DescriptionAttribute[] attributes2 =(DescriptionAttribute[])fi.GetCustomAttributes(typeof(DescriptionAttribute),false);
						    // The hint is the member's DescriptionAttribute text when it has one,
						    // else its name.
						    string des=(attributes2.Length>0)?attributes2[0].Description:str;
						    // An item is checked when the current value shares any bit with the
						    // member: with value 5 and members 1, 2 and 4, the items 1 and 4 start
						    // checked.
						    int ivalue=(int)Convert.ChangeType(value,typeof(int));
						    CheckItem ci=new CheckItem(allparent,str,ival,des);
						    checklist.Items.Add(ci,((ivalue & ival)>0));

					    }
				    }
			        // Height grows with the member count up to 10 rows: 3 nonzero members give cnt
			        // 4 and a panel 50 plus 4 font heights tall, while 20 members stop at 10 rows.
			        if (cnt>10) cnt=10;
				    listpanel.Height=50+checklist.Font.Height*cnt;
				    org_description="now editing flags\n" + context.PropertyDescriptor.PropertyType.ToString();
				    description.Text=org_description;
				    // Blocks until the drop-down closes, so the checked state is read only after
				    // the user is done.
				    edSvc.DropDownControl(listpanel);
				    cnt=0;
				    // cnt is reused as the accumulator; checking members 1 and 4 yields 5.
				    foreach (CheckItem ok in checklist.CheckedItems){
					    // Or-ing combines the flags, so a bit shared by overlapping members
					    // is counted only once.
					    cnt|=ok.value;
				        }
				    // Turns the combined int back into the property's enum type even when the bits
				    // match no single member; with nothing checked the result is 0.
				    return Enum.ToObject(context.PropertyDescriptor.PropertyType,cnt);
			        }
		        }

		    return value;
	    }
    }

}
