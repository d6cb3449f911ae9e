/*
 * Keeps print-preview pages in a list and stores each page's image with its page settings. The
 * collection only accepts pages through Add, which skips null pages. A plain page returns the
 * image it was given. The metafile variant copies the enhanced metafile's raw bytes through GDI
 * when it is built, deletes the native handle, and later makes a new Image from those bytes each
 * time ToImage is called. Defining CODE_ANALYSIS keeps the SuppressMessage attribute below,
 * because that attribute only applies when this symbol is defined.
 */
#define CODE_ANALYSIS

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;

using Bribelio.Win32;

namespace Bribelio.WinForms
{
    /// <summary>
    /// Wraps a private list, so Add is the only way pages get in and enumeration never yields a
    /// null page.
    /// </summary>
    public class PrintPreviewPageCollection : IEnumerable<PrintPreviewPage>
    {
        private List<PrintPreviewPage> m_collection;
        public PrintPreviewPageCollection()
        {
            m_collection = new List<PrintPreviewPage>();
        }
        public void Add(PrintPreviewPage page)
        {
            // A null page is dropped without an error, so Count and the indexes only cover pages
            // that were actually stored.
            if (page == null) return;
            m_collection.Add(page);
        }
        public void Clear()
        {
            m_collection.Clear();
        }
        public PrintPreviewPage this[int index]
        {
            get { return m_collection[index]; }
        }
        public int IndexOf(PrintPreviewPage page)
        {
            return m_collection.IndexOf(page);
        }
        public bool Contains(PrintPreviewPage page)
        {
            return m_collection.Contains(page);
        }
        public int Count
        {
            get { return m_collection.Count; }
        }
        public IEnumerator<PrintPreviewPage> GetEnumerator()
        {
            // The list's struct enumerator is boxed and cast to the generic interface that callers
            // enumerate through.
            return (IEnumerator<PrintPreviewPage>)m_collection.GetEnumerator();
        }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }
    }
    public class PrintPreviewPage
    {
        private Image m_pageImage = null;
        private System.Drawing.Printing.PageSettings m_pageSettings = null;
        public PrintPreviewPage(Image pageImage, System.Drawing.Printing.PageSettings pageSettings)
        {
            m_pageImage = pageImage;
            m_pageSettings = pageSettings;
        }
        public System.Drawing.Printing.PageSettings Settings
        {
            get { return m_pageSettings; }
        }
        public virtual Image ToImage()
        {
            return m_pageImage;
        }
    }
    public class PrintPreviewMetafilePage : PrintPreviewPage
    {
        /// <summary>
        /// Holds the whole metafile as bytes; the base image stays null, so every image read goes
        /// through the ToImage override.
        /// </summary>
        private byte[] m_binary;
        public PrintPreviewMetafilePage(Image pageImage, System.Drawing.Printing.PageSettings pageSettings)
            : base(null, pageSettings)
        {
            m_binary = GetMetafileBytesFrom(pageImage);
        }
        public override Image ToImage()
        {
            // Each call builds a new Image from the same bytes, so two calls return separate
            // instances that can be disposed on their own.
            return GetImageFromMetafileBytes(m_binary);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults",
            MessageId = "Bribelio.Win32.NativeMethods.GetEnhMetaFileBits(System.Int32,System.Int32,System.Byte[])")]
        private static byte[] GetMetafileBytesFrom(Image image)
        {
            if (image == null) throw new ArgumentNullException("image");
            Metafile mf = image as Metafile;
            int emfHandle = mf.GetHenhmetafile().ToInt32();
            // The first call passes a null buffer and gets back the byte size needed. The second
            // call fills a buffer of exactly that size.
            int bufferSize = NativeMethods.GetEnhMetaFileBits(emfHandle, 0, null);
            byte[] tempBits = new byte[bufferSize];
            NativeMethods.GetEnhMetaFileBits(emfHandle, bufferSize, tempBits);
            // After the bytes are copied the native handle is released, and the byte array is the
            // only copy of the page left.
            DeleteEnhMetaFile(new IntPtr(emfHandle));
            return tempBits;
        }
        [DllImport("gdi32.dll")]
        [return: MarshalAs(UnmanagedType.Bool)]
        private static extern bool DeleteEnhMetaFile(IntPtr hemf);
        private static Image GetImageFromMetafileBytes(byte[] binary)
        {
            if (binary == null) throw new ArgumentNullException("binary");
            // Image.FromStream needs its stream to stay open for as long as the image exists, so
            // the stream is handed over with the image here and not closed.
            MemoryStream ms = new MemoryStream(binary);
            return Image.FromStream(ms);
        }
    }
}
