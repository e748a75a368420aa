/*
 * Gives Crystal Reports a cacheable source for the infNiveles report: each CreateReport call
 * builds a new report document tied to this component's site, and the three properties report
 * fixed caching settings.
 */
namespace Reportes {
    
    
    [global::System.Drawing.ToolboxBitmapAttribute(typeof(global::CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfNiveles : global::System.ComponentModel.Component, global::CrystalDecisions.ReportSource.ICachedReport {
        
        public CachedinfNiveles() {
        }
        
        /// <summary>
        /// Every setter in this class is empty, so assigned values are discarded and the getters
        /// keep returning their constants.
        /// </summary>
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
        
        public virtual global::System.TimeSpan CacheTimeOut {
            get {
                // Uses the library's default cache timeout rather than a report-specific span.
                return global::CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
            }
            set {
            }
        }
        
        public virtual global::CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport() {
            global::CrystalDecisions.CrystalReports.Engine.ReportDocument result = default(global::CrystalDecisions.CrystalReports.Engine.ReportDocument);
            Reportes.infNiveles rpt = new Reportes.infNiveles();
            // Passes on this component's Site, which is null when the component is not sited.
            rpt.Site = base.Site;
            result = rpt;
            return result;
        }
        
        public virtual string GetCustomizedCacheKey(global::CrystalDecisions.Shared.RequestContext request) {
            // Always returns null and never reads the request, so no per-request key is supplied.
            string result = default(string);
            string key = null;
            result = key;
            return result;
        }
    }
}
