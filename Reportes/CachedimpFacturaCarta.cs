/*
 * Exposes the impFacturaCarta report to Crystal Reports' caching through ICachedReport. The
 * properties report fixed cache settings, and CreateReport builds a new report instance for the
 * engine.
 */
using System;

namespace Reportes
{
    [System.Drawing.ToolboxBitmapAttribute(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedimpFacturaCarta : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport
    {
        public CachedimpFacturaCarta()
        {
        }

        public virtual bool IsCacheable
        {
            get
            {
                // The setter discards assignments, so this always reads true.
                bool IsCacheable = true;
                return IsCacheable;
            }
            set
            {
            }
        }

        public virtual bool ShareDBLogonInfo
        {
            get
            {
                // Always false, and the setter ignores writes, so callers can't turn logon sharing
                // on.
                bool ShareDBLogonInfo = false;
                return ShareDBLogonInfo;
            }
            set
            {
            }
        }

        public virtual TimeSpan CacheTimeOut
        {
            get
            {
                // Always the library's default timeout; any assigned value is dropped.
                TimeSpan CacheTimeOut = CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
                return CacheTimeOut;
            }
            set
            {
            }
        }

        public virtual CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport()
        {
            CrystalDecisions.CrystalReports.Engine.ReportDocument result;
            impFacturaCarta rpt = new impFacturaCarta();
            // Hands this component's Site to the new report so both sit in the same container.
            rpt.Site = this.Site;
            result = rpt;
            return result;
        }

        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request)
        {
            string result;
            // Every request gets null here, whatever its contents.
            string key = null;
            result = key;
            return result;
        }
    }
}
