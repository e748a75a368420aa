/*
 * Wraps a Crystal Reports report that the base class loads from the resource named below, and
 * exposes its sections as typed properties. Each section property reads ReportDefinition.Sections
 * by position, not by name. The property names do not follow that order. The attributes keep these
 * properties out of the designer's property grid and out of designer-generated code.
 */
using System.ComponentModel;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;

namespace Reportes {
    public class infDesgloseBillete : ReportClass {
        public infDesgloseBillete() {
        }

        /// <summary>
        /// The getter always returns the fixed resource name, and the empty setter discards any
        /// assigned value, so the name cannot be changed.
        /// </summary>
        public override string ResourceName {
            get { return "infDesgloseBillete.rpt"; }
            set { }
        }

        /// <summary>
        /// Each property is tied to a position, so reordering sections in the .rpt file makes it
        /// return a different section.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section1 { get { return ReportDefinition.Sections[0]; } }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section2 { get { return ReportDefinition.Sections[1]; } }

        /// <summary>
        /// Section7 reads index 2, even though the next name in sequence would suggest otherwise.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section7 { get { return ReportDefinition.Sections[2]; } }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section14 { get { return ReportDefinition.Sections[3]; } }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section10 { get { return ReportDefinition.Sections[4]; } }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section8 { get { return ReportDefinition.Sections[5]; } }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section11 { get { return ReportDefinition.Sections[6]; } }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section12 { get { return ReportDefinition.Sections[7]; } }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section9 { get { return ReportDefinition.Sections[8]; } }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section13 { get { return ReportDefinition.Sections[9]; } }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section4 { get { return ReportDefinition.Sections[10]; } }

        /// <summary>
        /// This is the highest index used, 11, so reading it needs a report with at least twelve
        /// sections.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section5 { get { return ReportDefinition.Sections[11]; } }
    }
}
