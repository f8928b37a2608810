// Stands in for the Crystal Reports engine (CrystalDecisions.CrystalReports.Engine, .Shared, .ReportSource):
// a report keeps the DataSet and the parameter values it is given; no .rpt layout is read.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;

namespace CrystalDecisions.Shared
{
    public interface IParameterField { string Name { get; } object Value { get; set; } }
}

namespace CrystalDecisions.ReportSource
{
    // What the viewer reads from a report.
    public interface IReportSource { DataSet DataSource { get; } IEnumerable<Shared.IParameterField> Parameters { get; } }
}

namespace CrystalDecisions.CrystalReports.Engine
{
    public class Section { public string Name { get; set; } }

    public class Sections : List<Section> { }

    /// <summary>
    /// Sections stays empty here, while a loaded Crystal Reports report lists its sections.
    /// </summary>
    public class ReportDefinition { public Sections Sections { get; } = new Sections(); }

    public class ParameterFieldDefinition : Shared.IParameterField
    {
        public string Name { get; internal set; }
        public object Value { get; set; }
    }

    // Parameter fields in the order they were first set; names match case-insensitively.
    public class ParameterFieldDefinitions : List<ParameterFieldDefinition>
    {
        public ParameterFieldDefinition this[string name]
        {
            get { return Find(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase)); }
        }
    }

    public class DataDefinition { public ParameterFieldDefinitions ParameterFields { get; } = new ParameterFieldDefinitions(); }

    public class ReportDocument : Component, ReportSource.IReportSource
    {
        public ReportDefinition ReportDefinition { get; } = new ReportDefinition();
        public DataDefinition DataDefinition { get; } = new DataDefinition();
        public DataSet DataSource { get; private set; }
        public IEnumerable<Shared.IParameterField> Parameters { get { return DataDefinition.ParameterFields; } }

        public void SetDataSource(DataSet dataSet) { DataSource = dataSet; }

        public void SetParameterValue(string name, object val)
        {
            var p = DataDefinition.ParameterFields[name];
            // A name the report does not define is added as a new parameter here, unlike Crystal
            // Reports, which throws because its parameters come from the report file.
            if (p == null) DataDefinition.ParameterFields.Add(p = new ParameterFieldDefinition { Name = name });
            p.Value = val;
        }
    }

    public class ReportClass : ReportDocument
    {
        public virtual string ResourceName { get; set; }
        public virtual bool NewGenerator { get; set; }
        public virtual string FullResourceName { get; set; }
    }
}
