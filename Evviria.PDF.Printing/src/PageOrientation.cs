/*
 * Holds a page's orientation choice as an OrientationType and a Rotated flag, both freely
 * settable. The internal constructors let the library create a default instance or copy another
 * one.
 */
using System.Runtime.InteropServices;

namespace Evviria.PDF.Printing
{
    public class PageOrientation
    {
        public OrientationType Type
        {
            get
            {
                return this.type;
            }
            set
            {
                this.type = value;
            }
        }
        public bool Rotated
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.rotated;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                this.rotated = value;
            }
        }
        
        
        /// <summary>
        /// Copies both fields, so later changes to the copy leave source untouched; source must not
        /// be null.
        /// </summary>
        internal PageOrientation(PageOrientation source)
        {
            this.type = source.type;
            this.rotated = source.rotated;
        }
        
        
        /// <summary>
        /// Defaults to Auto orientation, not rotated.
        /// </summary>
        internal PageOrientation()
        {
            this.type = OrientationType.Auto;
            this.rotated = false;
        }

        private OrientationType type;
        private bool rotated;
    }
}
