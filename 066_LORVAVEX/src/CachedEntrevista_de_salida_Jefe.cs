/*
 * Implements ICachedReport for the Entrevista_de_salida_Jefe report so a Crystal Reports cache can
 * build and keep instances of it. Its settings are constant: cacheable, logon information not
 * shared, and the default cache timeout. Each CreateReport call builds a separate report object.
 */
namespace LORVAVEX
{

    [System.Drawing.ToolboxBitmap(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedEntrevista_de_salida_Jefe : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport
    {

        public CachedEntrevista_de_salida_Jefe()
        {
        }

        public virtual bool IsCacheable
        {
            get
            {
                return true;
            }
            // Because the setter does nothing, a caller cannot turn caching off through this
            // property; the getter keeps returning true.
            set
            {
            }
        }

        public virtual bool ShareDBLogonInfo
        {
            get
            {
                return false;
            }
            set
            {
            }
        }

        public virtual System.TimeSpan CacheTimeOut
        {
            get
            {
                return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
            }
            set
            {
            }
        }

        public virtual CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport()
        {
            Entrevista_de_salida_Jefe rpt = new Entrevista_de_salida_Jefe();
            // Hands this component's Site to the new report so both belong to the same container.
            rpt.Site = this.Site;
            return rpt;
        }

        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request)
        {
            // Ignores the request and returns null whatever its contents.
            string key = null;
            //return default key 
            return key;
        }
    }
}
