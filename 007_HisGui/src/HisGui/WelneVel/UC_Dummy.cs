using System.Windows.Forms;

namespace HisGui.WelneVel
{
    /// <summary>
    /// The empty panel frmEinstellungen shows for a settings area that has no panel of its own.
    /// </summary>
    public class UC_Dummy : UserControl
    {
        public UC_Dummy()
        {
            this.Name = "UC_Dummy";
        }
    }
}
