/*
 * Supplies Crystal Reports with a cacheable wrapper that builds new infSueldosJornales report
 * documents on request. The caching settings are fixed in code and ignore any assigned value.
 */
namespace Reportes
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using CrystalDecisions.CrystalReports.Engine;
    using CrystalDecisions.ReportSource;
    using CrystalDecisions.Shared;

    [ToolboxBitmap(typeof(ExportOptions), "report.bmp")]
    public class CachedinfSueldosJornales : Component, ICachedReport
    {
        public CachedinfSueldosJornales()
        {
        }

        /// <summary>
        /// The setter discards its value, so this property stays true and the report remains
        /// eligible for caching.
        /// </summary>
        public virtual bool IsCacheable
        {
            get
            {
                bool cacheable = true;
                return cacheable;
            }
            set
            {
            }
        }

        /// <summary>
        /// Reports false whatever is assigned, so database logon info is not shared.
        /// </summary>
        public virtual bool ShareDBLogonInfo
        {
            get
            {
                bool shareLogon = false;
                return shareLogon;
            }
            set
            {
            }
        }

        public virtual TimeSpan CacheTimeOut
        {
            get
            {
                // Uses the library's default cache timeout; assignments are ignored.
                TimeSpan timeOut = CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
                return timeOut;
            }
            set
            {
            }
        }

        public virtual ReportDocument CreateReport()
        {
            infSueldosJornales reportDocument1 = new infSueldosJornales();

            // Passes on this component's Site so the new report shares its container.
            reportDocument1.Site = this.Site;
            ReportDocument result1 = reportDocument1;
            return result1;
        }

        public virtual string GetCustomizedCacheKey(RequestContext request)
        {
            // Returns null, so no custom cache key is supplied.
            string result1 = null;
            return result1;
        }
    }
}
