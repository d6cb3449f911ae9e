// Stands in for the report documents of Telerik Reporting: Report (a data source and named
// parameters, the fields shown of each row), ReportBook (report sources with an optional table of contents), the report sources
// that carry a document and its parameter values, and ObjectDataSource, which calls a method of a
// data access type when the report is processed.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Reflection;

namespace Telerik.Reporting
{
    /// <summary>
    /// A document that ReportProcessor can render: a Report or a ReportBook.
    /// </summary>
    public interface IReportDocument
    {
        string DocumentName { get; set; }
    }

    /// <summary>
    /// A report: its rows come from DataSource (an enumerable or an ObjectDataSource) and its
    /// header shows the report parameters.
    /// </summary>
    public class Report : IReportDocument
    {
        /// <summary>
        /// The data fields shown for each row, in order; every public property when empty.
        /// </summary>
        public List<string> Columns { get; } = new List<string>();

        public object DataSource { get; set; }

        public string DocumentName { get; set; }

        public ReportParameterCollection ReportParameters { get; } = new ReportParameterCollection();
    }

    public class ReportParameter
    {
        public ReportParameter(string name)
        {
            Name = name;
        }

        public string Name { get; }

        public object Value { get; set; }
    }

    /// <summary>
    /// Parameters by name; reading a name that is not there adds it.
    /// </summary>
    public class ReportParameterCollection : KeyedCollection<string, ReportParameter>
    {
        public new ReportParameter this[string name]
        {
            get
            {
                if (!Contains(name))
                    Add(new ReportParameter(name));
                return base[name];
            }
        }

        protected override string GetKeyForItem(ReportParameter item) => item.Name;
    }

    public enum ReportBookTocPosition
    {
        Front,
        Back
    }

    /// <summary>
    /// Several reports rendered as one document, with a table of contents report when
    /// TocReportSource is set.
    /// </summary>
    public class ReportBook : IReportDocument
    {
        public string DocumentName { get; set; }

        public ReportSourceCollection ReportSources { get; } = new ReportSourceCollection();

        public ReportBookTocPosition TocPosition { get; set; }

        public ReportSource TocReportSource { get; set; }
    }

    public class ReportSourceCollection : Collection<ReportSource>
    {
    }

    /// <summary>
    /// Names a document and the parameter values it is processed with.
    /// </summary>
    public abstract class ReportSource
    {
        public ParameterCollection Parameters { get; } = new ParameterCollection();
    }

    public class InstanceReportSource : ReportSource
    {
        public IReportDocument ReportDocument { get; set; }
    }

    public class Parameter
    {
        public Parameter(string name, object value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; }

        public object Value { get; set; }
    }

    public class ParameterCollection : Collection<Parameter>
    {
        public void Add(string name, object value)
        {
            Add(new Parameter(name, value));
        }
    }

    /// <summary>
    /// Calls the method DataMember of DataSource (an instance, or a type that is then created)
    /// when the report is processed; Parameters fill the method's arguments by name.
    /// </summary>
    public class ObjectDataSource
    {
        public object DataSource { get; set; }

        public string DataMember { get; set; }

        public ParameterCollection Parameters { get; } = new ParameterCollection();

        public IEnumerable GetData()
        {
            var target = DataSource is Type type ? Activator.CreateInstance(type) : DataSource;
            var method = target.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance)
                .First(m => m.Name == DataMember && m.GetParameters().Length == Parameters.Count);
            var args = method.GetParameters()
                .Select(p => Convert.ChangeType(Parameters.First(a => a.Name == p.Name).Value, p.ParameterType))
                .ToArray();
            return (IEnumerable)method.Invoke(target, args);
        }
    }
}
