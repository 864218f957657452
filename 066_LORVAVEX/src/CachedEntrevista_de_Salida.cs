/*
 * Serves the Entrevista_de_Salida report to a Crystal Reports cache via ICachedReport. The
 * property getters return fixed answers: cacheable, no shared database logon, and the library's
 * default timeout. CreateReport constructs a new document each time it is called.
 */
namespace LORVAVEX
{

    [System.Drawing.ToolboxBitmap(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedEntrevista_de_Salida : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport
    {

        public CachedEntrevista_de_Salida()
        {
        }

        public virtual bool IsCacheable
        {
            get
            {
                return true;
            }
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
            // Values assigned here are dropped, so the timeout always stays at
            // CachedReportConstants.DEFAULT_TIMEOUT.
            set
            {
            }
        }

        public virtual CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport()
        {
            Entrevista_de_Salida rpt = new Entrevista_de_Salida();
            // Site is copied from the factory so the created report joins the same container.
            rpt.Site = this.Site;
            return rpt;
        }

        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request)
        {
            // The request is not inspected; null is returned for every request.
            string key = null;
            //return default key 
            return key;
        }
    }
}
