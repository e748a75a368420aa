/*
 * Wraps the infConceptoSalari report for Crystal Reports caching: the report is marked cacheable,
 * uses the library's default timeout and does not share database logon info. Each CreateReport
 * call builds a new report on this component's site.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.ReportSource;
using CrystalDecisions.Shared;
using Microsoft.VisualBasic;


namespace Reportes {
	[ToolboxBitmap(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
	public class CachedinfConceptoSalari : Component, ICachedReport
	{

	
	
		public CachedinfConceptoSalari()
		{
		}
	
	
		public virtual bool IsCacheable
		{
			get
			{
				bool result = default(bool);
				result = true;
				return result;
			}
	
	
			// Assigned values are discarded, so the getter stays true.
			set
			{
			}
		}
	
	
		public virtual bool ShareDBLogonInfo
		{
			get
			{
				bool result = default(bool);
				result = false;
				return result;
			}
	
	
			set
			{
			}
		}
	
	
		public virtual TimeSpan CacheTimeOut
		{
			get
			{
				TimeSpan result = default(TimeSpan);
				result = CachedReportConstants.DEFAULT_TIMEOUT;
				return result;
			}
	
	
			set
			{
			}
		}
	
	
		public virtual ReportDocument CreateReport()
		{
			ReportDocument result = default(ReportDocument);
			Reportes.infConceptoSalari cachedReport = new Reportes.infConceptoSalari();
			// The new report gets this component's site, so both belong to the same container.
			cachedReport.Site = this.Site;
			result = cachedReport;
			return result;
		}
	
	
		/// <summary>
		/// Returns null for every request.
		/// </summary>
		public virtual string GetCustomizedCacheKey(RequestContext request)
		{
			string result = default(string);
			string key = null;
			result = key;
			return result;
		}
	}
	
	
}
