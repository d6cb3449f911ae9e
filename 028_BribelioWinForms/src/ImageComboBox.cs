using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Bribelio.WinForms
{
    /// <summary>A ComboBox whose items show an image from its ImageList before their text. Items
    /// are <see cref="ImageComboBoxItem"/> objects naming their image by index; other objects show
    /// their text only.</summary>
    [ToolboxItem(true)]
    public class ImageComboBox : ComboBox
    {
        private ImageList m_imageList;

        public ImageComboBox()
            : base()
        {
            m_imageList = null;
            this.DrawMode = DrawMode.OwnerDrawFixed;
            this.DropDownStyle = ComboBoxStyle.DropDownList;
        }

        [DefaultValue(typeof(ImageList), "Nothing"), Description("The images the items show, by index.")]
        public ImageList ImageList
        {
            get
            {
                return m_imageList;
            }
            set
            {
                m_imageList = value;

                // Items are as tall as the images, or the text when that is taller.
                if (m_imageList != null)
                {
                    this.ItemHeight = Math.Max(m_imageList.ImageSize.Height, this.Font.Height);
                }
                this.Invalidate();
            }
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();

            if (e.Index >= 0 && e.Index < this.Items.Count)
            {
                object item = this.Items[e.Index];
                Rectangle bounds = e.Bounds;
                int textLeft = bounds.Left + 1;

                ImageComboBoxItem imageItem = item as ImageComboBoxItem;
                if (imageItem != null && m_imageList != null &&
                    imageItem.ImageIndex >= 0 && imageItem.ImageIndex < m_imageList.Images.Count)
                {
                    Size imageSize = m_imageList.ImageSize;
                    int imageTop = bounds.Top + (bounds.Height - imageSize.Height) / 2;
                    m_imageList.Draw(e.Graphics, bounds.Left + 1, imageTop, imageItem.ImageIndex);
                    textLeft += imageSize.Width + 3;
                }

                string text = this.GetItemText(item);
                if (!string.IsNullOrEmpty(text))
                {
                    Rectangle textBounds = new Rectangle(textLeft, bounds.Top, Math.Max(0, bounds.Right - textLeft), bounds.Height);
                    TextRenderer.DrawText(e.Graphics, text, e.Font, textBounds, e.ForeColor,
                        TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis);
                }
            }

            e.DrawFocusRectangle();
            base.OnDrawItem(e);
        }
    }

    /// <summary>An item of an <see cref="ImageComboBox"/>: its text, the index of its image in the
    /// combo box's ImageList, and a Tag for the caller's data.</summary>
    public class ImageComboBoxItem
    {
        private string m_text;
        private int m_imageIndex;
        private object m_tag;

        public ImageComboBoxItem()
            : this(string.Empty, -1)
        {
        }

        public ImageComboBoxItem(string text, int imageIndex)
        {
            m_text = (text == null) ? string.Empty : text;
            m_imageIndex = imageIndex;
            m_tag = null;
        }

        public string Text
        {
            get { return m_text; }
            set { m_text = (value == null) ? string.Empty : value; }
        }

        /// <summary>Zero based index into the ImageList; -1 for no image.</summary>
        public int ImageIndex
        {
            get { return m_imageIndex; }
            set { m_imageIndex = value; }
        }

        public object Tag
        {
            get { return m_tag; }
            set { m_tag = value; }
        }

        /// <summary>The combo box shows this text.</summary>
        public override string ToString()
        {
            return m_text;
        }
    }
}
