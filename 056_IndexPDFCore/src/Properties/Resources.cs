using System.Drawing;
using System.IO;

namespace IndexPDFCore.Properties
{
    /// <summary>
    /// Recursos de IndexPDFCore: el SQL del reporte IDSEPDF y su .rpt (recursos incrustados) y los
    /// iconos del menú (imágenes en blanco).
    /// </summary>
    internal static class Resources
    {
        private static byte[] Leer(string Nombre)
        {
            using (Stream s = typeof(Resources).Assembly.GetManifestResourceStream("IndexPDFCore.Properties." + Nombre))
            using (MemoryStream ms = new MemoryStream())
            {
                s.CopyTo(ms);
                return ms.ToArray();
            }
        }

        internal static string EmployePDF { get { return System.Text.Encoding.UTF8.GetString(Leer("EmployePDF.sql")); } }
        internal static byte[] IDSEREPORT { get { return Leer("IDSEREPORT.rpt"); } }
        internal static Bitmap Configuration_Wizard { get { return new Bitmap(32, 32); } }
        internal static Bitmap Folder_2_Down { get { return new Bitmap(32, 32); } }
        internal static Bitmap Company_icon2 { get { return new Bitmap(32, 32); } }
        internal static Bitmap Tools_4 { get { return new Bitmap(32, 32); } }
    }
}
