// Stand-in for the third-party component Chris.Beckett.MenuImageLib.MenuImage, which is not to be
// had: it draws an image from an ImageList in front of a menu item's text. Only the members the
// product calls are here (the constructor with a container, ImageList, SetMenuImage).
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Chris.Beckett.MenuImageLib
{
    public class MenuImage : Component
    {
        private const int ImageSpace = 22;
        private ImageList _imageList;
        private readonly Hashtable _images = new Hashtable();

        public MenuImage(IContainer container)
        {
            if (container != null)
                container.Add(this);
        }

        public ImageList ImageList
        {
            get { return _imageList; }
            set { _imageList = value; }
        }

        /// <summary>
        /// Gives the menu item the image at the given index of ImageList (the index as text); the
        /// item is then drawn by this component.
        /// </summary>
        public void SetMenuImage(MenuItem menuItem, string imageIndex)
        {
            if (!_images.ContainsKey(menuItem))
            {
                menuItem.OwnerDraw = true;
                menuItem.MeasureItem += new MeasureItemEventHandler(OnMeasureItem);
                menuItem.DrawItem += new DrawItemEventHandler(OnDrawItem);
            }
            _images[menuItem] = imageIndex;
        }

        private Image GetImage(MenuItem item)
        {
            int index;
            string key = _images[item] as string;
            if (_imageList == null || key == null || !int.TryParse(key, out index)) return null;
            if (index < 0 || index >= _imageList.Images.Count) return null;
            return _imageList.Images[index];
        }

        private void OnMeasureItem(object sender, MeasureItemEventArgs e)
        {
            MenuItem item = (MenuItem)sender;
            SizeF text = e.Graphics.MeasureString(item.Text, SystemInformation.MenuFont);
            e.ItemWidth = ImageSpace + (int)Math.Ceiling(text.Width) + 8;
            e.ItemHeight = Math.Max(ImageSpace, (int)Math.Ceiling(text.Height) + 4);
        }

        private void OnDrawItem(object sender, DrawItemEventArgs e)
        {
            MenuItem item = (MenuItem)sender;
            bool selected = (e.State & DrawItemState.Selected) != 0;
            e.Graphics.FillRectangle(selected ? SystemBrushes.Highlight : SystemBrushes.Menu, e.Bounds);
            Image image = GetImage(item);
            if (image != null)
                e.Graphics.DrawImage(image, e.Bounds.Left + 3, e.Bounds.Top + (e.Bounds.Height - image.Height) / 2, image.Width, image.Height);
            Brush textBrush = !item.Enabled ? SystemBrushes.GrayText : selected ? SystemBrushes.HighlightText : SystemBrushes.MenuText;
            using (StringFormat sf = new StringFormat())
            {
                sf.LineAlignment = StringAlignment.Center;
                sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;
                RectangleF r = new RectangleF(e.Bounds.Left + ImageSpace, e.Bounds.Top, e.Bounds.Width - ImageSpace, e.Bounds.Height);
                e.Graphics.DrawString(item.Text, SystemInformation.MenuFont, textBrush, r, sf);
            }
        }
    }
}
