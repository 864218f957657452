/*
 * Supplies a Crystal Reports cache with CARTA_RENUNCIA report documents through the ICachedReport
 * contract. The cache reads the three properties to decide on caching, logon sharing and lifetime.
 * It calls CreateReport when it needs a fresh document.
 */
namespace LORVAVEX
{

    [System.Drawing.ToolboxBitmap(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedCARTA_RENUNCIA : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport
    {

        public CachedCARTA_RENUNCIA()
        {
        }

        public virtual bool IsCacheable
        {
            get
            {
                return true;
            }
            // The setter discards whatever is assigned, so IsCacheable always reads true; the
            // other two setters behave the same way.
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
            CARTA_RENUNCIA rpt = new CARTA_RENUNCIA();
            // Copies this component's Site onto the new report so the report is placed in the same
            // container as its factory.
            rpt.Site = this.Site;
            return rpt;
        }

        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request)
        {
            string key = null;
            //return default key 
            return key;
        }
    }
}
