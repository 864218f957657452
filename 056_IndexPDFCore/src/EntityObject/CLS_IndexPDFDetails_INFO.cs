using System;

namespace IndexPDFCore.EntityObject
{
    /// <summary>
    /// Movimiento de un asegurado dentro de un acuse IDSE (detalle del libro IndexPDF).
    /// </summary>
    public class CLS_IndexPDFDetails_INFO
    {
        public string TypeMov { get; set; }
        public string NSS { get; set; }
        public string NameAssured { get; set; }
        public float BaseSalary { get; set; }
        public string EXT { get; set; }
        public string UMF { get; set; }
        public string TypeSalary { get; set; }
        public DateTime MoveDate { get; set; }
        public string TypeJob { get; set; }
        public float Down { get; set; }
    }
}
