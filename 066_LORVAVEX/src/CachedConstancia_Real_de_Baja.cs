/*
 * Acts as an ICachedReport factory for the Constancia_Real_de_Baja report. It marks the report as
 * cacheable with the library's default timeout and without shared database logon. It builds a new
 * document on each CreateReport call.
 */
namespace LORVAVEX
{

    [System.Drawing.ToolboxBitmap(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedConstancia_Real_de_Baja : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport
    {

        public CachedConstancia_Real_de_Baja()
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
            // Assignments are ignored, so logon information is never shared between cached
            // instances no matter what a caller sets.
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
            Constancia_Real_de_Baja rpt = new Constancia_Real_de_Baja();
            // The new report inherits this component's Site, keeping it in the same container as
            // the factory that made it.
            rpt.Site = this.Site;
            return rpt;
        }

        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request)
        {
            // The request argument is never read, so the result is null for every request.
            string key = null;
            //return default key 
            return key;
        }
    }
}
