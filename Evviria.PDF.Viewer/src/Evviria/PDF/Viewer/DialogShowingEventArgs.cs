/*
 * Carries the type of a dialog about to be shown, fixed when this assembly creates the object, and
 * a Cancel flag that starts false and that handlers may set.
 */
using System;

namespace Evviria.PDF.Viewer
{
    public class DialogShowingEventArgs : EventArgs
    {
        private DialogType dialogType;

        private bool cancel;

        public bool Cancel
        {
            get { return cancel; }
            set { cancel = value; }
        }

        public DialogType DisplayingDialogType
        {
            get { return dialogType; }
        }

        internal DialogShowingEventArgs(DialogType dialogType)
        {
            this.dialogType = dialogType;
            this.cancel = false;
        }
    }
}
