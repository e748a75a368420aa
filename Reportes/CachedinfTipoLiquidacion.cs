/*
 * Gives the Crystal Reports cache a cacheable source that builds new infTipoLiquidacion reports,
 * with the default cache timeout and no shared database logon.
 */
namespace Reportes {
	
	[System.Drawing.ToolboxBitmapAttribute(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
	public class CachedinfTipoLiquidacion : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport {
		
		public CachedinfTipoLiquidacion() {
		}
		
		public virtual bool IsCacheable {
			get {
				return true;
			}
			// The setter discards its value, so the property always reads true.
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
			CrystalDecisions.CrystalReports.Engine.ReportDocument result = new infTipoLiquidacion();
			// Gives the new report this component's site.
			result.Site = this.Site;
			return result;
		}
		
		public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request) {
			string key;
			// Returns null for every request, so no customized key is built.
			key = null;
			return key;
		}
	}
}
