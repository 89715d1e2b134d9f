/*
 * Exception for printing failures, with or without an inner exception; its constructors are
 * internal, so only the library creates it.
 */
using System;

namespace Evviria.PDF.Printing
{
    public class PrintingException : Exception
    {
        
        internal PrintingException(string message, Exception innerException) : base(message, innerException)
        {
        }
        
        
        internal PrintingException(string message) : base(message)
        {
        }
    }
}
