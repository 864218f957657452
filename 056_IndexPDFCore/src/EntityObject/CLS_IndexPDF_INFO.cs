/*
 * Holds the header of one IDSE acknowledgment as typed values: folio, lot, employer identity,
 * signature data and source file name. It also holds IMSS and operation counters for
 * cancellations, modifications and re-entries, plus the per-worker movements in Details.
 */
using System;
using System.Collections.Generic;

namespace IndexPDFCore.EntityObject
{
    /// <summary>
    /// Encabezado de un acuse IDSE (PDF del IMSS) importado al libro IndexPDF.
    /// </summary>
    public class CLS_IndexPDF_INFO
    {
        public int Id { get; set; }
        public string FolioNumber { get; set; }
        public string NumberLot { get; set; }
        public string RFCPattern { get; set; }
        public string EmployerRegistry { get; set; }
        public string BussinesName { get; set; }
        public DateTime DateLot { get; set; }
        public string CertifiedSeries { get; set; }
        public string Fingerprint { get; set; }
        public string NameFile { get; set; }
        public string DigitalStamp { get; set; }
        /// <summary>
        /// The counters are float, not int, so whole-number counts are stored as floating-point
        /// values.
        /// </summary>
        public float DownImss { get; set; }
        public float ModifImss { get; set; }
        public float ReingImss { get; set; }
        public float TotalImss { get; set; }
        public float DownOpe { get; set; }
        public float ModifOpe { get; set; }
        public float ReingOpe { get; set; }
        public float TotalOpe { get; set; }
        /// <summary>
        /// This has no initializer and stays null until a list is assigned, so adding movements
        /// requires creating the list first.
        /// </summary>
        public List<CLS_IndexPDFDetails_INFO> Details { get; set; }
    }
}
