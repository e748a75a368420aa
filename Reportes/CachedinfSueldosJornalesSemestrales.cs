/*
 * Serves as the Crystal Reports cache wrapper for infSueldosJornalesSemestrales: the engine reads
 * its caching settings, then calls CreateReport to get a new report document. The setters discard
 * every assignment, so the report stays cacheable, keeps database logons unshared and uses the
 * library's default timeout.
 */
namespace Reportes {
    using System;
    
    [global::System.Drawing.ToolboxBitmapAttribute(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfSueldosJornalesSemestrales : global::System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport {
        
        public CachedinfSueldosJornalesSemestrales() {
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
        
        public virtual global::System.TimeSpan CacheTimeOut {
            get {
                return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
            }
            set {
            }
        }
        
        public virtual CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport() {
            infSueldosJornalesSemestrales rpt = new infSueldosJornalesSemestrales();
            // Copying Site gives the new report the same container as this component.
            rpt.Site = this.Site;
            return rpt;
        }
        
        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request) {
            // No request-specific key is built, so every request gets null here.
            string key = null;
            return key;
        }
    }
}
