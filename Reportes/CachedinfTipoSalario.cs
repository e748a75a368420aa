/*
 * Supplies the Crystal Reports cache with a new infTipoSalario report through ICachedReport, using
 * fixed cache settings: cacheable, no shared database logon, library default timeout.
 */
namespace Reportes {
    
    
    [System.Drawing.ToolboxBitmapAttribute(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfTipoSalario : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport {
        
        public CachedinfTipoSalario() {
        }

        public virtual bool IsCacheable {
            get {
                bool result = true;
                return result;
            }
            // Assigned values are discarded, so the getter's fixed value stays in effect; the same
            // holds for the other two setters.
            set {
            }
        }

        public virtual bool ShareDBLogonInfo {
            get {
                bool result = false;
                return result;
            }
            set {
            }
        }

        public virtual System.TimeSpan CacheTimeOut {
            get {
                System.TimeSpan result = CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
                return result;
            }
            set {
            }
        }

        public virtual CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport() {
            CrystalDecisions.CrystalReports.Engine.ReportDocument result;
            infTipoSalario report = new infTipoSalario();
            // The report takes this component's Site, so it sits in the same container as its
            // creator.
            report.Site = base.Site;
            result = report;
            return result;
        }

        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request) {
            string result;
            // The request is never read; the method always returns null.
            string key = null;
            result = key;
            return result;
        }
    }
}
