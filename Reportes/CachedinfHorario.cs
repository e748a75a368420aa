/*
 * Serves the infHorario report to Crystal Reports' cache as cacheable, with the default timeout
 * and no shared logon info, and builds a new infHorario on each CreateReport call.
 */
using System.ComponentModel;
using System.Drawing;
using CrystalDecisions.Shared;
using CrystalDecisions.ReportSource;
using CrystalDecisions.CrystalReports.Engine;
namespace Reportes
{
	[ToolboxBitmapAttribute(typeof(ExportOptions),"report.bmp")]
	public class CachedinfHorario : Component, ICachedReport
	{

		public CachedinfHorario()
		{
		}

		public virtual bool IsCacheable
		{
			get
			{
                return true;
			}
			// The setter ignores assignment, so these properties always return fixed values.
			set
			{
				
			}
		}

		public virtual bool ShareDBLogonInfo
		{
			get
			{
				return false;
			}
			set
			{
				
			}
		}

		public virtual System.TimeSpan CacheTimeOut
		{
			get
			{
				return CachedReportConstants.DEFAULT_TIMEOUT;
			}
			set
			{
				
			}
		}

		public virtual ReportDocument CreateReport()
		{
			infHorario report = new infHorario();
			// The new report gets this component's Site.
			report.Site = this.Site;
			return report;
		}

		public virtual string GetCustomizedCacheKey(RequestContext request)
		{
			string key = null;

			
			return key;
		}

	}
}
