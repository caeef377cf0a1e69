using System;
using System.Data;

namespace CyviTia.AddinUtils.DataSets
{
    /// <summary>
    /// Texts from which the rest of a message is discarded when only its latest part is printed:
    /// quoted-message separators, mobile signatures and standard disclaimers. LoadXML reads them
    /// from DiscardPoints.xml, embedded in this assembly.
    /// </summary>
    public class DiscardPoints : DataSet
    {
        public DiscardPointsDataTable _DiscardPoints { get; } = new DiscardPointsDataTable();

        public DiscardPoints()
        {
            DataSetName = "DiscardPoints";
            Tables.Add(_DiscardPoints);
        }

        public void LoadXML()
        {
            using (var stream = typeof(DiscardPoints).Assembly.GetManifestResourceStream("CyviTia.AddinUtils.DataSets.DiscardPoints.xml"))
            {
                ReadXml(stream);
            }
        }

        public class DiscardPointsDataTable : DataTable
        {
            public DiscardPointsDataTable() : base("DiscardPoint")
            {
                Columns.Add("Active", typeof(bool));
                Columns.Add("Text", typeof(string));
            }

            protected override Type GetRowType()
            {
                return typeof(DiscardPointsRow);
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new DiscardPointsRow(builder);
            }
        }

        public class DiscardPointsRow : DataRow
        {
            internal DiscardPointsRow(DataRowBuilder builder) : base(builder) { }

            public bool Active
            {
                get { return (bool)this["Active"]; }
            }

            public string Text
            {
                get { return (string)this["Text"]; }
            }
        }
    }
}
