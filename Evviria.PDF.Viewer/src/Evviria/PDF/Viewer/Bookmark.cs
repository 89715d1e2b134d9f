using System;
using System.Collections.Generic;

namespace Evviria.PDF.Viewer
{
    /// <summary>
    /// An outline entry of the document: its title, its 0-based page (-1 when it has no page
    /// destination) and its children.
    /// </summary>
    internal class Bookmark
    {
        private string title;

        private int pageIndex;

        private List<Bookmark> children = new List<Bookmark>();

        internal string Title
        {
            get { return title; }
        }

        internal int PageIndex
        {
            get { return pageIndex; }
        }

        internal List<Bookmark> Children
        {
            get { return children; }
        }

        /// <summary>
        /// Reads the children of an outline item (IntPtr.Zero: the top level) of an FPDF_DOCUMENT.
        /// </summary>
        internal static List<Bookmark> Load(IntPtr document, IntPtr parent)
        {
            List<Bookmark> list = new List<Bookmark>();
            for (IntPtr item = ViewerNativeMethods.FPDFBookmark_GetFirstChild(document, parent); item != IntPtr.Zero; item = ViewerNativeMethods.FPDFBookmark_GetNextSibling(document, item))
            {
                Bookmark bookmark = new Bookmark();
                uint length = ViewerNativeMethods.FPDFBookmark_GetTitle(item, null, 0);
                byte[] buffer = new byte[length];
                ViewerNativeMethods.FPDFBookmark_GetTitle(item, buffer, length);
                // UTF-16LE with a terminating null.
                bookmark.title = length > 2 ? System.Text.Encoding.Unicode.GetString(buffer, 0, (int)length - 2) : string.Empty;
                IntPtr dest = ViewerNativeMethods.FPDFBookmark_GetDest(document, item);
                bookmark.pageIndex = dest == IntPtr.Zero ? -1 : ViewerNativeMethods.FPDFDest_GetDestPageIndex(document, dest);
                bookmark.children = Load(document, item);
                list.Add(bookmark);
            }
            return list;
        }
    }
}
