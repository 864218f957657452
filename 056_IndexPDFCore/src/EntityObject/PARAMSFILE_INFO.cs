namespace IndexPDFCore.EntityObject
{
    /// <summary>
    /// Parámetros de una importación de archivo (EMA, EBA, SUA mensual/bimestral, crédito Infonavit).
    /// </summary>
    public class PARAMSFILE_INFO
    {
        /// <summary>
        /// CIN (056) y CFN (055) nombran la misma importación de crédito Infonavit.
        /// </summary>
        public enum TypesImport { EMA, EBA, SUAM, SUAB, CIN, CFN = CIN }

        public string EmployerRegistry;
        public string YearProcess;
        public string MonthProcess;
        public string NameFile;
        public TypesImport TypeImport;
    }
}
