#pragma warning disable 1591

namespace Reportes {
    
    
    /// <summary>
    /// Cached Report
    /// </summary>
    [global::System.Drawing.ToolboxBitmapAttribute(typeof(global::CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfRegistroVacacionesAnuales : global::System.ComponentModel.Component, global::CrystalDecisions.ReportSource.ICachedReport {
        
        public CachedinfRegistroVacacionesAnuales() {
        }
        
        /// <summary>
        /// Indicates if the report should be reloaded from the database after the system restarts.
        /// </summary>
        public virtual bool IsCacheable {
            get {
                return true;
            }
            // The value is fixed and assignments are ignored, so caching stays on.
            set {
                        }
        }
        
        /// <summary>
        /// Indicates if the report is shared, or if the load is user-specific.
        /// </summary>
        public virtual bool ShareDBLogonInfo {
            get {
                // False keeps database logon details per user, never shared across users of the
                // cached report.
                return false;
            }
            set {
                        }
        }
        
        /// <summary>
        /// The length of time from when the report was added to the cache, after which
        ///             the report should no longer be used.
        /// </summary>
        public virtual global::System.TimeSpan CacheTimeOut {
            get {
                return global::CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
            }
            set {
                        }
        }
        
        
        /// <summary>
        /// Creates an instance of the Report as a ReportDocument.
        /// </summary>
        public virtual global::CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport() {
            global::Reportes.infRegistroVacacionesAnuales rpt = new global::Reportes.infRegistroVacacionesAnuales();
             // The new report takes this component's Site, so it runs in the same container
             // context as the wrapper that created it.
             rpt.Site = this.Site; return rpt;
        }
        
        /// <summary>
        /// Generates a string that represents the current configuration of the
        ///             Report object.  No customized key is used, so null is returned.
        /// </summary>
        public virtual string GetCustomizedCacheKey(global::CrystalDecisions.Shared.RequestContext request) {
            // Null means no custom key, so requests that differ only in context share one cache
            // entry.
            string key = null;
            
            return key;
        }
    }
}

#pragma warning restore 1591
