namespace HisGui.Properties
{
    /// <summary>
    /// The assembly's resources: the three toolbar images of the custom-property panels
    /// (UC_CustProps_DefProps, UC_CustProps_DefColls). The images themselves are lost; each is a
    /// blank 48x48 placeholder.
    /// </summary>
    internal class Resources
    {
        internal static System.Drawing.Bitmap _077_AddFile_48x48_72
        {
            get { return Leer(); }
        }

        internal static System.Drawing.Bitmap _126_Edit_48x48_72
        {
            get { return Leer(); }
        }

        internal static System.Drawing.Bitmap delete
        {
            get { return Leer(); }
        }

        private static System.Drawing.Bitmap Leer()
        {
            return new System.Drawing.Bitmap(48, 48);
        }
    }
}
