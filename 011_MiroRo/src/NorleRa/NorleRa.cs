/*
 * Creates scaled copies of article JPEG images. makeDZVImage works out the source folder, the
 * destination folder and a subfolder named after the first three characters of the article number.
 * The destination comes from the parameter, HisCloudConnector.ini or a dzv subfolder. It then
 * hands the file to skaliereBildProportional, which keeps the aspect ratio while fixing either the
 * width or the height. Failures inside the try blocks come back as false; errors before
 * makeDZVImage's try, such as creating the folder, reach the caller.
 */
using System;
using System.Management;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace MiroRo.NorleRa
{
    public static class NorleRa
    {
        public static bool makeDZVImage(string iartnr, int width = 320, bool bOverwrite = true, string strSourcePath = "", string strDestinationPath = "")
        {
            if (strSourcePath == "")
                strSourcePath = TaldeVik.DBCode.GetBILDER();
            if (strSourcePath == "")
                return false;

            // An empty INI value falls back to a dzv folder under the source path.
            if (strDestinationPath == "")
                strDestinationPath = MiroRoNET.GetIni("Pictures", "PicturePath", "", Path.Combine(TaldeVik.DBCode.GetUSER(), "HisCloudConnector.ini"));
            if (strDestinationPath == "")
                strDestinationPath = Path.Combine(strSourcePath, "dzv");

            // Images are grouped by the first three characters of the article number, so 123456
            // goes into a folder named 123.
            strDestinationPath = Path.Combine(strDestinationPath, iartnr.Substring(0, 3));
            if (!System.IO.Directory.Exists(strDestinationPath))
            {
                System.IO.Directory.CreateDirectory(strDestinationPath);
            }

            string strSource = strSourcePath + "\\" + iartnr + ".jpg";
            string strDestination = strDestinationPath + "\\" + iartnr + ".jpg";

            try
            {
                if (File.Exists(strSource))
                {
                    if (!skaliereBildProportional(strSource, strDestination, width, true, bOverwrite))
                        return false;
                }
                else
                {
                    // A missing source image is thrown and caught below, so the caller just sees
                    // false.
                    throw new Exception("Kein Bild Vorhanden");
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        public static bool skaliereBildProportional(string strSource, string strDestination, int iLen, bool bIsWhidth, bool bOverwrite)
        {
            Bitmap oSourceBitmap = null;
            try
            {
                if (!File.Exists(strSource))
                    return false;
                // With bOverwrite false, an existing destination is kept and false is returned;
                // otherwise the old file is deleted before writing.
                if (!bOverwrite && File.Exists(strDestination))
                    return false;
                if (File.Exists(strDestination))
                    File.Delete(strDestination);

                oSourceBitmap = new Bitmap(strSource);
                Size NewSize = new Size();
                if (bIsWhidth)
                {
                    // Example: an 800x600 source with iLen 320 by width gives 600/800 = 0.75 and a
                    // height of 240, so 320x240. Convert.ToInt32 rounds the product to the nearest
                    // integer.
                    double fHeight = (Convert.ToDouble(oSourceBitmap.Height) / Convert.ToDouble(oSourceBitmap.Width));
                    int iHeight = Convert.ToInt32(iLen * fHeight);
                    NewSize = new Size(iLen, iHeight);
                }
                else
                {
                    double fWhidth = (Convert.ToDouble(oSourceBitmap.Width) / Convert.ToDouble(oSourceBitmap.Height));
                    int iWhidth = Convert.ToInt32(iLen * fWhidth);
                    NewSize = new Size(iWhidth, iLen);
                }

                // If the computed size equals the source size, the bitmap is saved without
                // resampling and without an explicit format.
                if (NewSize == oSourceBitmap.Size)
                {
                    oSourceBitmap.Save(strDestination);
                    return true;
                }
                else
                {
                    using (Bitmap oResizedBitmap = new Bitmap(oSourceBitmap, NewSize))
                    {
                        oResizedBitmap.Save(strDestination, ImageFormat.Jpeg);
                    }
                    return true;
                }
            }
            catch
            {
                return false;
            }
            finally
            {
                // GDI+ keeps the source file open while the Bitmap exists, so it is released here
                // on every path.
                if (oSourceBitmap != null)
                    oSourceBitmap.Dispose();
                oSourceBitmap = null;
            }
        }
    }
}
