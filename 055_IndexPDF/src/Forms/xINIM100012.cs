using System;

namespace IndexPDF.Forms
{
    /// <summary>
    /// Monitor de carpetas (opción FAA): la misma importación de xINIM100010, que arranca sola al
    /// abrirse cuando RumImport es verdadero.
    /// </summary>
    public class xINIM100012 : xINIM100010
    {
        public bool RumImport { get; set; }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            Text = "Monitor de carpetas IDSE";
            if (RumImport) Iniciar();
        }
    }
}
