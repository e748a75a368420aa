/*
 * Wraps the impFacturaOficio report as a Crystal Reports ICachedReport, so a report source can
 * read its caching settings and get a fresh document from CreateReport.
 */
namespace Reportes {
    [global::System.Drawing.ToolboxBitmapAttribute(typeof(global::CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedimpFacturaOficio : global::System.ComponentModel.Component, global::CrystalDecisions.ReportSource.ICachedReport {
        public CachedimpFacturaOficio() {
        }
        /// <summary>
        /// Always reports true; the setter ignores any assigned value.
        /// </summary>
        public virtual bool IsCacheable {
            get {
                bool _value = true;
                return _value;
            }
            set {
            }
        }
        /// <summary>
        /// Fixed at false, with assignments discarded, so database logon info is not shared.
        /// </summary>
        public virtual bool ShareDBLogonInfo {
            get {
                bool _value = false;
                return _value;
            }
            set {
            }
        }
        /// <summary>
        /// Uses the library's default timeout; assigned values are dropped.
        /// </summary>
        public virtual global::System.TimeSpan CacheTimeOut {
            get {
                global::System.TimeSpan _value = global::CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
                return _value;
            }
            set {
            }
        }
        public virtual global::CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport() {
            global::CrystalDecisions.CrystalReports.Engine.ReportDocument _value;
            Reportes.impFacturaOficio _reportDocument = new Reportes.impFacturaOficio();
            // Hands the component's Site to the new report so both sit in the same container.
            _reportDocument.Site = this.Site;
            _value = _reportDocument;
            return _value;
        }

        public virtual string GetCustomizedCacheKey(global::CrystalDecisions.Shared.RequestContext request) {
            string _value;
            // Returning null supplies no customized cache key.
            string key = null;
            _value = key;
            return _value;
        }
    }
}
