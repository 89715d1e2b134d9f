/*
 * Exception for a PDF that cannot be loaded; its internal constructors mean only this assembly
 * creates it, for example in InputPdf.CreateLoadException.
 */
using System;

namespace Evviria.PDF.Printing
{
    public class DocumentLoadException : PrintingException
    {
        
        internal DocumentLoadException(string message, Exception innerException) : base(message, innerException)
        {
        }
        
        
        internal DocumentLoadException(string message) : base(message)
        {
        }
    }
}
