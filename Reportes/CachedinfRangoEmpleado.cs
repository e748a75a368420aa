/*
 * Exposes infRangoEmpleado to the Crystal Reports caching infrastructure through ICachedReport,
 * reporting fixed caching settings and building a fresh report document whenever the cache asks
 * for one.
 */
#pragma warning disable 1591

namespace Reportes {
    
    
    /// <summary>
    ///Represents the strongly typed cached report class.
    ///</summary>
    [global::System.Drawing.ToolboxBitmapAttribute(typeof(global::CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfRangoEmpleado : global::System.ComponentModel.Component, global::CrystalDecisions.ReportSource.ICachedReport {
        
        #region Constructors
        
        // The default constructor.

public CachedinfRangoEmpleado() {
        }
        #endregion
        
        #region Properties
        
        /// <summary>
        /// Always reports true; the setter discards assigned values, so callers cannot turn caching
        /// off.
        /// </summary>
        public virtual bool IsCacheable {
            get {
                return true;
            }
            set {
            }
        }
        
        /// <summary>
        /// Always false; assignments are ignored.
        /// </summary>
        public virtual bool ShareDBLogonInfo {
            get {
                return false;
            }
            set {
            }
        }
        
        /// <summary>
        /// Returns the library's default timeout constant; setting it has no effect.
        /// </summary>
        public virtual global::System.TimeSpan CacheTimeOut {
            get {
                return global::CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
            }
            set {
            }
        }
        #endregion
        
        #region Methods
        
        /// <summary>
        /// Creates a new instance on each call and passes on this component's Site.
        /// </summary>
        public virtual global::CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport() {
            global::CrystalDecisions.CrystalReports.Engine.ReportDocument result = new infRangoEmpleado();
            result.Site = this.Site;
            return result;
        }
        
        /// <summary>
        /// Returns null for every request, so no request-specific key is supplied.
        /// </summary>
        public virtual string GetCustomizedCacheKey(global::CrystalDecisions.Shared.RequestContext request) {
            string key = null;
            return key;
        }
        #endregion
    }
}

#pragma warning restore 1591
