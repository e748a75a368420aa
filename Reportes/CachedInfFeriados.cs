/*
 * Wraps the InfFeriados report for a Crystal Reports host that caches reports. CreateReport builds
 * a new report that shares this component's Site. The getters fix caching on, with the library's
 * default timeout and no shared database logon. Every setter ignores the value it is given.
 */
namespace Reportes {
    [System.Drawing.ToolboxBitmapAttribute(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedInfFeriados : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport {
        public CachedInfFeriados() {
        }
        public virtual bool IsCacheable {
            get {
                return true;
            }
            set {
            }
        }
        public virtual bool ShareDBLogonInfo {
            get {
                return false;
            }
            set {
            }
        }
        public virtual System.TimeSpan CacheTimeOut {
            get {
                return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
            }
            set {
            }
        }
        public virtual CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport() {
            InfFeriados report = new InfFeriados();
            // Gives the new report the same component site as this wrapper.
            report.Site = this.Site;
            return report;
        }
        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request) {
            // Always null, so no request-specific cache key is supplied.
            string key = null;
            return key;
        }
    }
}
