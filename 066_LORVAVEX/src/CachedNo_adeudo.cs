/*
 * Lets a Crystal Reports cache obtain No_adeudo report documents through ICachedReport. The cache
 * checks the fixed property answers for caching, logon sharing and timeout. It then calls
 * CreateReport to get a new document whenever one is needed.
 */
namespace LORVAVEX
{

    [System.Drawing.ToolboxBitmap(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedNo_adeudo : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport
    {

        public CachedNo_adeudo()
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
                // The setter below is empty, so this library default is the only timeout ever
                // reported.
                return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
            }
            set
            {
            }
        }

        public virtual CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport()
        {
            No_adeudo rpt = new No_adeudo();
            // Assigning the factory's Site places the fresh report in the same container as this
            // component.
            rpt.Site = this.Site;
            return rpt;
        }

        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request)
        {
            // The request is not consulted, so every call yields null.
            string key = null;
            //return default key 
            return key;
        }
    }
}
