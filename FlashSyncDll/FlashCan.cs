using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace FlashCan
{
    /// <summary>
    /// The cancel request that the window and the engine share during a sync.
    /// </summary>
    [ComImport]
    [Guid("C3E1B0A2-5D47-4F2B-9A61-2E8D7C4B9F10")]
    [CoClass(typeof(CUserCancelClass))]
    public interface CUserCancel
    {
        bool GLOBALCANCELSTATE { get; set; }
        bool Confirm_GLOBALCANCELSTATE();
    }

    [ClassInterface(ClassInterfaceType.None)]
    public class CUserCancelClass : CUserCancel
    {
        private bool m_bConfirmed;

        /// <summary>
        /// Set when the user presses Cancel or closes the window during a sync.
        /// </summary>
        public virtual bool GLOBALCANCELSTATE { get; set; }

        /// <summary>
        /// True when a cancel was requested and the user confirms it; the user is asked once, and
        /// No clears the request.
        /// </summary>
        public virtual bool Confirm_GLOBALCANCELSTATE()
        {
            if (GLOBALCANCELSTATE && !m_bConfirmed)
            {
                if (MessageBox.Show("Do you want to cancel the synchronization?", "Cancel",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    m_bConfirmed = true;
                }
                else
                {
                    GLOBALCANCELSTATE = false;
                }
            }
            return GLOBALCANCELSTATE;
        }
    }
}
