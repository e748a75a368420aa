/*
 * Supplies Crystal Reports with cacheable instances of the infDocumentos report through
 * ICachedReport, with fixed cache settings.
 */
using CrystalDecisions;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;
using Microsoft.VisualBasic;
using System;
using System.ComponentModel;
using System.Drawing;
using CrystalDecisions.ReportSource;
namespace Reportes
{
	[ToolboxBitmap(typeof(CrystalDecisions.Shared.ExportOptions),"report.bmp")] 
	public class CachedinfDocumentos : Component, ICachedReport
	{
		public CachedinfDocumentos()
		{
		}
		public virtual bool IsCacheable
		{
			get
			{
            bool isCacheable = true;
            return isCacheable;
			}
			// The setter discards the assigned value, so the getter keeps returning true.
			set
			{
			}
		}
		public virtual bool ShareDBLogonInfo
		{
			get
			{
            // Database logon info is not shared, and assignments are ignored.
            bool shareDBLogonInfo = false;
            return shareDBLogonInfo;
			}
			set
			{
			}
		}
		public virtual TimeSpan CacheTimeOut
		{
			get
			{
            TimeSpan cacheTimeOut = CachedReportConstants.DEFAULT_TIMEOUT;
            return cacheTimeOut;
			}
			set
			{
			}
		}
		public virtual ReportDocument CreateReport()
		{
		    infDocumentos rpt = new infDocumentos();
		    // The new report takes this component's Site.
		    rpt.Site=this.Site;
            return rpt;
		}

		public virtual string GetCustomizedCacheKey(RequestContext request)
		{
            // Returning null supplies no customized cache key.
            string key = null;
            return key;
		}
	}
}
