#pragma warning disable 1591

namespace Reportes {
    
    
    /// <summary>
    /// Cached version of a ReportDocument object.
    /// </summary>
    [global::System.Drawing.ToolboxBitmapAttribute(typeof(global::CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfResumenPresupuestoCliente : global::System.ComponentModel.Component, global::CrystalDecisions.ReportSource.ICachedReport {

        /// <summary>
        /// Constructor
        /// </summary>
        public CachedinfResumenPresupuestoCliente() {
        }

        /// <summary>
        /// Indicates whether the cached report data can be shared across users (true) or not (false). 
        /// </summary>
        public virtual bool IsCacheable {
            get {
                bool value = true;
                return value;
            }
            set {
            }
        }

        /// <summary>
        /// Indicates whether the database logon information can be shared across users (true) or not (false). 
        /// </summary>
        public virtual bool ShareDBLogonInfo {
            get {
                bool value = false;
                return value;
            }
            set {
            }
        }

        /// <summary>
        /// The length of time the report should be cached.
        /// </summary>
        public virtual global::System.TimeSpan CacheTimeOut {
            get {
                global::System.TimeSpan value = global::CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
                return value;
            }
            set {
            }
        }

        /// <summary>
        /// Creates a new instance of the report.
        /// </summary>
        public virtual global::CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport() {
            global::CrystalDecisions.CrystalReports.Engine.ReportDocument result;
            infResumenPresupuestoCliente tempReport;
            tempReport = new infResumenPresupuestoCliente();
            tempReport.Site = this.Site;
            result = tempReport;
            return result;
        }

        public virtual string GetCustomizedCacheKey(global::CrystalDecisions.Shared.RequestContext request) {
            string result;
            string key = null;
            result = key;
            return result;
        }
    }
}

#pragma warning restore 1591
