// Stands in for ISetting of the absent LORLEDOR.Core library and the DCON setting types of the
// absent LORLEDOR.DataStructures library, written from their callers (025, 026, 031): a named
// value read from or written to an instrument, with the type it converts to.
using System;
using System.Collections.Generic;

namespace LORLEDOR.Core
{
    public interface ISetting
    {
        string Name { get; set; }
        object Data { get; set; }
        Type DataType { get; set; }
    }
}

namespace LORLEDOR.DataStructures
{
    using LORLEDOR.Core;

    /// <summary>
    /// A setting of an ICP DAS module, read and written as DCON text.
    /// </summary>
    public interface IDconSetting : ISetting
    {
    }

    public class DconSetting : IDconSetting
    {
        public DconSetting()
        {
        }

        public DconSetting(string name, Type dataType, object data = null)
        {
            Name = name;
            DataType = dataType;
            Data = data;
        }

        public string Name { get; set; }
        public object Data { get; set; }
        public Type DataType { get; set; }
    }

    /// <summary>
    /// A set of bits, each with the name of what it switches.
    /// </summary>
    public interface IBitmap
    {
        int Data { get; set; }
        IList<string> Options { get; }
    }

    public class Bitmap : IBitmap
    {
        public Bitmap(IEnumerable<string> options, int data = 0)
        {
            Options = new List<string>(options);
            Data = data;
        }

        public int Data { get; set; }
        public IList<string> Options { get; }

        public bool this[int bit]
        {
            get { return (Data & (1 << bit)) != 0; }
            set { Data = value ? Data | (1 << bit) : Data & ~(1 << bit); }
        }
    }

    /// <summary>
    /// A 4-bit value.
    /// </summary>
    public interface INibble
    {
        int Data { get; set; }
    }
}
