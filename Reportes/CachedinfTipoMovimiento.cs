namespace Reportes
{
    
    
    /// <summary>
    ///Default cache class for the infTipoMovimiento report; creates new instances of Reportes.infTipoMovimiento.
    /// </summary>
    [global::System.Drawing.ToolboxBitmapAttribute(typeof(global::CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfTipoMovimiento : global::System.ComponentModel.Component, global::CrystalDecisions.ReportSource.ICachedReport
    {
        public CachedinfTipoMovimiento()
        {
        }
        
        /// <summary>
        ///Gets a value indicating whether the report may be cached.
        /// </summary>
        public virtual bool IsCacheable
        {
            get
            {
                return true;
            }
            // The assigned value is discarded, so IsCacheable always reads true.
            set
            {
            }
        }
        
        /// <summary>
        ///Gets a value indicating whether database logon information is shared.
        /// </summary>
        public virtual bool ShareDBLogonInfo
        {
            get
            {
                return false;
            }
            // Assignments are ignored; logon information is never shared.
            set
            {
            }
        }
        
        /// <summary>
        ///Gets the time before the cached report instance expires.
        /// </summary>
        public virtual System.TimeSpan CacheTimeOut
        {
            get
            {
                return global::CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
            }
            // Assignments are ignored; the engine's default timeout always applies.
            set
            {
            }
        }
        
        /// <summary>
        ///Creates an instance of the ReportDocument class.
        /// </summary>
        public virtual global::CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport()
        {
            // Every call builds a fresh instance; none is kept or reused here.
            global::CrystalDecisions.CrystalReports.Engine.ReportDocument result = new infTipoMovimiento();
            // The new report takes this component's site; it stays null when this component is not
            // sited.
            result.Site = this.Site;
            return result;
        }
        
        /// <summary>
        ///Gets a customized cache key for the ReportDocument instance; none is used.
        /// </summary>
        public virtual string GetCustomizedCacheKey(global::CrystalDecisions.Shared.RequestContext request)
        {
            // Null means no customized key for any request, whatever it contains.
            string result = null;
            return result;
        }
    }
}
