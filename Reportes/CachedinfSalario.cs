/*
 * Adapts the infSalarioMinimo report to the Crystal Reports cached-report interface. A report
 * source reads the fixed cache settings from its properties and calls CreateReport to get an
 * instance; every property setter discards what is assigned.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;
using CrystalDecisions.ReportSource;

namespace Reportes {
	[ToolboxBitmapAttribute(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
	public class CachedinfSalario : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport {
		public CachedinfSalario() {
		}

		/// <summary>
		/// Always returns true; assigned values are ignored.
		/// </summary>
		public virtual bool IsCacheable {
			get {
				bool cacheability = true;

				return cacheability;
			}
			set {
			}
		}
		
		/// <summary>
		/// Always returns false, whatever is assigned.
		/// </summary>
		public virtual bool ShareDBLogonInfo {
			get {
				bool shareability = false;

				return shareability;
			}
			set {
			}
		}
		
		/// <summary>
		/// Returns the library's default timeout; a set value has no effect.
		/// </summary>
		public virtual TimeSpan CacheTimeOut {
			get {
				TimeSpan cacheTimeOut = CachedReportConstants.DEFAULT_TIMEOUT;

				return cacheTimeOut;
			}
			set {
			}
		}
		
		public virtual ReportDocument CreateReport() {
			ReportDocument report;

			infSalarioMinimo rpt = new infSalarioMinimo();
			// Each call builds a new infSalarioMinimo that shares this component's site.
			rpt.Site = this.Site;
			report = rpt;

			return report;
		}
		
		/// <summary>
		/// Returns null for every request; the request argument is never read.
		/// </summary>
		public virtual string GetCustomizedCacheKey(RequestContext request) {
			string key;

			string keyValue = null;
			key = keyValue;

			return key;
		}
	}
}
