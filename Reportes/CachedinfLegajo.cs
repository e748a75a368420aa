/*
 * Supplies a Crystal Reports cached-report source: the caching settings are fixed values exposed
 * through the properties, and CreateReport builds a new infLegajo document on each call.
 */
using System;
using CrystalDecisions.Shared;
using CrystalDecisions.ReportSource;
namespace Reportes {
    
    using System.Drawing;
    
    [System.Drawing.ToolboxBitmap(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfLegajo : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport {
        
        public CachedinfLegajo() {
        }
        
        public virtual bool IsCacheable {
            get {
                return true;
            }
            // Assigned values are discarded, so this property always reads true; the same holds
            // for the other two setters.
            set {
            }
        }
        
        public virtual bool ShareDBLogonInfo {
            get {
                // Database logon information is reported as not shared.
                return false;
            }
            set {
            }
        }
        
        public virtual System.TimeSpan CacheTimeOut {
            get {
                return CachedReportConstants.DEFAULT_TIMEOUT;
            }
            set {
            }
        }
        
        public virtual CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport() {
            CrystalDecisions.CrystalReports.Engine.ReportDocument result = default(CrystalDecisions.CrystalReports.Engine.ReportDocument);
            global::Reportes.infLegajo rpt = default(global::Reportes.infLegajo);
            rpt = new global::Reportes.infLegajo();
            // Gives the new report this component's Site, so both sit in the same container.
            rpt.Site = this.Site;
            result = rpt;
            return result;
        }
        
        public virtual string GetCustomizedCacheKey(RequestContext request) {
            string result = default(string);
            // The request is never read, so the returned key is always null.
            string key = null;
            key = null;
            result = key;
            return result;
        }
    }
}
