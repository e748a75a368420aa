/*
 * Wraps the infDesgloseBillete report for Crystal Reports caching: the properties declare it
 * cacheable, with the library's default timeout and no shared database logon, and CreateReport
 * builds a new report instance on each call.
 */
namespace Reportes {
    [System.Drawing.ToolboxBitmapAttribute(typeof(CrystalDecisions.Shared.ExportOptions), @"report.bmp")]
    public class CachedinfDesgloseBillete : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport {
        
        public CachedinfDesgloseBillete() {
        }
        
        public virtual bool IsCacheable {
            get {
                bool isCacheable = true;
                return isCacheable;
            }
            set {
            }
        }
        
        public virtual bool ShareDBLogonInfo {
            get {
                // Logon details are therefore not reported as shared between cached copies of this
                // report.
                bool shareDBLogonInfo = false;
                return shareDBLogonInfo;
            }
            set {
            }
        }
        
        public virtual System.TimeSpan CacheTimeOut {
            get {
                // The timeout comes straight from the library constant, so it changes only if
                // CachedReportConstants does.
                System.TimeSpan cacheTimeOut = CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
                return cacheTimeOut;
            }
            set {
            }
        }
        
        public virtual CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport() {
            CrystalDecisions.CrystalReports.Engine.ReportDocument result;
            infDesgloseBillete report = new infDesgloseBillete();
            // The new report gets this component's Site, so both sit in the same container.
            report.Site = this.Site;
            result = report;
            return result;
        }
        
        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request) {
            string result;
            // No custom key is built, so every request gets null whatever its context.
            string key = null;
            result = key;
            return result;
        }
    }
}
