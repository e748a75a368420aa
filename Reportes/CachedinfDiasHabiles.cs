/*
 * Exposes the infDiasHabiles report as a Crystal Reports cacheable component with fixed cache
 * settings, building a fresh report document on each CreateReport call.
 */
using System;
using System.Drawing;
using System.Data.SqlClient;
using System.ComponentModel;

namespace Reportes
{
	[ToolboxBitmapAttribute(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
	public class CachedinfDiasHabiles : Component, CrystalDecisions.ReportSource.ICachedReport
	{
		public CachedinfDiasHabiles()
		{}
	
		public virtual bool IsCacheable 
		{ 
			get{ return true; } 
			// The setters here and below discard assigned values, so these settings cannot be
			// changed at runtime.
			set{} 
		}
		public virtual bool ShareDBLogonInfo 
		{ 
			get{ return false; } 
			set{} 
		}
		public virtual System.TimeSpan CacheTimeOut 
		{ 
			get{ return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT; }
			set{} 
		}
	
		public virtual CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport()
		{
			CrystalDecisions.CrystalReports.Engine.ReportDocument cachedReport=new Reportes.infDiasHabiles();
			// Hands this component's Site to the new report so it shares the same hosting
			// container.
			cachedReport.Site=this.Site;
			return cachedReport;
		}
	
		public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request)
		{
			string key=null;
			return key;
		}
	}

}
