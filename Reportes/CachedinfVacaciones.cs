/*
 * Supplies a report to the Crystal Reports caching layer. CreateReport builds a new
 * infEscalaVacaciones each call and gives it this component's Site. The three properties return
 * fixed values and their setters discard any assignment.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using CrystalDecisions.ReportSource;

namespace Reportes
{
  
    [ToolboxBitmap(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfVacaciones : Component, ICachedReport
    {
   
        public CachedinfVacaciones()
        {
        }

        public virtual bool IsCacheable
        {
            get
            {
                return true;
            }
                    // The empty setter drops any assigned value, so IsCacheable always reads true.
                    set
            {}
        }
        
        public virtual bool ShareDBLogonInfo
        {
            get
            {
                return false;
            }
                    set
            {}
        }
        
        public virtual TimeSpan CacheTimeOut
        {
            get
            {
                    return CachedReportConstants.DEFAULT_TIMEOUT;
            }
                    set
            {}
        }
        
        public virtual CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport()
        {
                infEscalaVacaciones rptH = new infEscalaVacaciones();
                // The new report shares this component's site, if one is set.
                rptH.Site = this.Site;
                return rptH;
     
        }
        
        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request)
        {
            // The key stays null for every request; nothing from the request context goes into it.
            string key = null;
           
            return key;
        }
    }
}
