// Reportes tipados que el código de esta parte crea (New X, o el CreateReport de un Cached*):
// cada uno es la clase que el diseñador de Crystal Reports genera sobre su X.rpt, reducida a lo que el
// código usa (ResourceName y FullResourceName). El sustituto de Crystal Reports (stubs/CrystalDecisions) no lee el
// diseño, así que no se incrusta ningún .rpt; exportar escribe el nombre, los parámetros, la fórmula y las filas.

namespace LORVAVEX
{
    public class CARTA_RENUNCIA : CrystalDecisions.CrystalReports.Engine.ReportClass
    {
        public override string ResourceName
        {
            get { return "CARTA_RENUNCIA.rpt"; }
            set { /* Do nothing */ }
        }

        public override string FullResourceName
        {
            get { return "LORVAVEX.CARTA_RENUNCIA.rpt"; }
            set { /* Do nothing */ }
        }
    }

    public class Constancia_Real_de_Baja : CrystalDecisions.CrystalReports.Engine.ReportClass
    {
        public override string ResourceName
        {
            get { return "Constancia_Real_de_Baja.rpt"; }
            set { /* Do nothing */ }
        }

        public override string FullResourceName
        {
            get { return "LORVAVEX.Constancia_Real_de_Baja.rpt"; }
            set { /* Do nothing */ }
        }
    }

    public class Entrevista_de_salida_Jefe : CrystalDecisions.CrystalReports.Engine.ReportClass
    {
        public override string ResourceName
        {
            get { return "Entrevista_de_salida_Jefe.rpt"; }
            set { /* Do nothing */ }
        }

        public override string FullResourceName
        {
            get { return "LORVAVEX.Entrevista_de_salida_Jefe.rpt"; }
            set { /* Do nothing */ }
        }
    }

    public class No_adeudo : CrystalDecisions.CrystalReports.Engine.ReportClass
    {
        public override string ResourceName
        {
            get { return "No_adeudo.rpt"; }
            set { /* Do nothing */ }
        }

        public override string FullResourceName
        {
            get { return "LORVAVEX.No_adeudo.rpt"; }
            set { /* Do nothing */ }
        }
    }
}
