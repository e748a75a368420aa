namespace Reportes
{
    // Cachable class representing the Crystal Report.
    [System.Drawing.ToolboxBitmap(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfRegistroEmpleados : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport
    {

        /// <summary>
        /// The constructor.
        /// </summary>
        public CachedinfRegistroEmpleados()
        {
        }

        /// <summary>
        /// Indicates if the report should be cached
        /// </summary>
        public virtual bool IsCacheable
        {
            get
            {
                bool isTmpCacheable = true;
                return isTmpCacheable;
            }
            // Assigned values are discarded, so the getter always returns true.
            set
            {
            }
        }

        /// <summary>
        /// Indicates if the report is shared
        /// </summary>
        public virtual bool ShareDBLogonInfo
        {
            get
            {
                bool isTmpShared = false;
                return isTmpShared;
            }
            // Assigned values are discarded, so database logon details are never shared.
            set
            {
            }
        }

        /// <summary>
        /// The duration of the cache item in minutes. The report will be cached for this time.
        /// </summary>
        public virtual System.TimeSpan CacheTimeOut
        {
            get
            {
                // Always the library's default timeout; the setter ignores assigned values.
                System.TimeSpan cacheLife = CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
                return cacheLife;
            }
            set
            {
            }
        }

        /// <summary>
        /// Creates the cahched report object
        /// </summary>
        public virtual CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport()
        {
            CrystalDecisions.CrystalReports.Engine.ReportDocument result;
            // Every call builds a new report instance; nothing is reused here.
            infRegistroEmpleados rpt = new infRegistroEmpleados();
            // Hands this component's site, which may be null, to the report so both belong to the
            // same container.
            rpt.Site = this.Site;
            result = rpt;

            return result;
        }

        /// <summary>
        /// Generates the cache key for the given request.
        /// </summary>
        /// <param name="request">The request object.</param>
        /// <returns>The cache key</returns>
        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request)
        {
            string key;
            // Null supplies no customized key for any request.
            key = null;
            return key;
        }
    }
}
