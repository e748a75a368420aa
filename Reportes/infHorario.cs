/*
 * Ties a Crystal Reports document class to one fixed report resource name.
 */
using System;
using System.Drawing;
using CrystalDecisions.Shared;
using CrystalDecisions.CrystalReports.Engine;

namespace Reportes
{
	[ToolboxBitmapAttribute(typeof(ExportOptions),"report.bmp"), Serializable()]
	public partial class infHorario : ReportClass
	{
		public override string ResourceName
		{
			get
			{
				return "infHorario.rpt";
			}
			// Assigned values are discarded, so the name never changes.
			set
			{
			}
		}
	}
}
