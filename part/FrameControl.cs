/*
 * Sets the Enabled flag of a GroupBox and of the controls inside it, descending through nested
 * GroupBoxes so that each level gets the same value.
 */
using System.Windows.Forms;


public static class FrameControl
{
    public static void FrameEnable(ref GroupBox fraFrame, bool bEnabled)
    {
        fraFrame.Enabled = bEnabled;
        //==============================
        //Scan the controls in the form for controls that are in the Frame
        foreach (Control c in fraFrame.Controls)
        {
            if (c.Parent.Name == fraFrame.Name)
            {
                if ((c is GroupBox) && c.Name != fraFrame.Name)
                {
                    GroupBox GroupBoxControl = (GroupBox)c;
                    // A nested GroupBox goes through this same method, which sets its own flag and
                    // then its children's.
                    FrameEnable(ref GroupBoxControl, bEnabled);
                }
                else
                {
                    c.Enabled = bEnabled;
                }
            }
        }
    }
}
