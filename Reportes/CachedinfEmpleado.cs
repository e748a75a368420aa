 /*
  * Exposes the infEmpleado report to the Crystal Reports caching interface: fixed property values
  * declare it cacheable with the library's default timeout and no shared logon info, and
  * CreateReport supplies a new report instance when one is needed.
  */
 namespace Reportes {
    
    
    [global::System.Drawing.ToolboxBitmapAttribute(typeof(global::CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfEmpleado : global::System.ComponentModel.Component, global::CrystalDecisions.ReportSource.ICachedReport {
        
        public CachedinfEmpleado() {
        }
        
        /// <summary>
        /// Setters in this class discard assigned values, so each getter keeps returning its fixed
        /// value.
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
                return global::CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
            }
            set {
            }
        }
        
        public virtual global::CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport() {
            // A new infEmpleado is built on each call, and copying Site attaches it to this
            // component's container.
            infEmpleado rpt = new infEmpleado();
            rpt.Site = this.Site;
            return rpt;
        }

        /// <summary>
        /// Always returns null and ignores the request.
        /// </summary>
        public virtual string GetCustomizedCacheKey(global::CrystalDecisions.Shared.RequestContext request) {
            string key = null;
            return key;
        }
    }
}
