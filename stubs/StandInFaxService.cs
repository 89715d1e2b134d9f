// Stand-in for the Windows fax service (FaxStartPrintJob, FaxPrintCoverPage, FaxFreeBuffer of
// winfax.dll) on a printer marked "can fax" in printers.txt. Its pages are drawn by a stand-in
// device context; when the document ends it writes "<printer> - <document> - fax.txt" beside
// the page images: the fax id, the fax fields, the cover page fields and the page image files.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Evviria.PDF.Printing
{
    internal class StandInFaxService
    {
        private static int _lastFaxId;

        private List<string> _record = new List<string>();

        /// <summary>
        /// Starts a fax on the printer: returns the fax context, the fax id and a device context
        /// whose document is already started.
        /// </summary>
        internal static unsafe IntPtr StartPrintJob(string printerName, string documentName, _FaxOptions* faxOptions, out int faxId, out IntPtr hdc)
        {
            StandInFaxService fax = new StandInFaxService();
            faxId = ++_lastFaxId;
            fax._record.Add("faxId: " + faxId);
            fax._record.Add("documentName: " + documentName);
            fax.Read(*faxOptions, "");
            hdc = StandInDeviceContext.CreateDC(printerName, StandInPrinter.All.Find(p => p.Name == printerName).CreateDevMode());
            StandInDeviceContext dc = StandInDeviceContext.FromHandle(hdc);
            dc.StartDoc(documentName);
            dc.DocumentEnded = fax.WriteRecord;
            return GCHandle.ToIntPtr(GCHandle.Alloc(fax));
        }

        internal static unsafe void PrintCoverPage(IntPtr faxContext, _FaxCoverPageInfo* coverPageInfo)
        {
            ((StandInFaxService)GCHandle.FromIntPtr(faxContext).Target).Read(*coverPageInfo, "coverPage.");
        }

        internal static void FreeBuffer(IntPtr faxContext)
        {
            GCHandle.FromIntPtr(faxContext).Free();
        }

        /// <summary>
        /// Records each string field of the native structure as "name: value".
        /// </summary>
        private void Read(object structure, string prefix)
        {
            foreach (FieldInfo field in structure.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic))
            {
                long pointer = Convert.ToInt64(field.GetValue(structure));
                _record.Add(prefix + field.Name + ": " + (pointer == 0 ? "" : Marshal.PtrToStringUni(new IntPtr(pointer))));
            }
        }

        private void WriteRecord(StandInDeviceContext dc)
        {
            List<string> lines = new List<string>(_record);
            foreach (string file in dc.PageFiles)
            {
                lines.Add("page: " + Path.GetFileName(file));
            }
            File.WriteAllLines(dc.DocumentFilePrefix + " - fax.txt", lines);
        }
    }
}
