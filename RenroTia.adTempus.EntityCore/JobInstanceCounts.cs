/*
 * Holds three nullable job counts and moves them between XML and a DataTable. ToXml and FromXml
 * round-trip the object through XmlSerializer; writing with an empty namespace mapping keeps the
 * xsi and xsd declarations out of the output. FromDataTable reads only the first row.
 */
#region ================================================
using System.Data;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System;
#endregion

namespace RenroTia.adTempus.EntityCore
{
    public class JobInstanceCounts
    {
        #region Public Fields
        public int? ActiveJobs;
        public int? FailedJobs;
        public int? WarningJobs;
        #endregion

        #region Public Methods
        public void ToXml(XmlWriter writer)
        {
            var parser = new XmlSerializer(typeof (JobInstanceCounts));

            var ns = new XmlSerializerNamespaces();
            ns.Add("", "");

            parser.Serialize(writer, this, ns);
        }


        public static JobInstanceCounts FromXml(XmlReader reader)
        {
            var parser = new XmlSerializer(typeof (JobInstanceCounts));

            return (JobInstanceCounts) parser.Deserialize(reader);
        }


        public static JobInstanceCounts FromDataTable(DataTable sourceTable)
        {
            JobInstanceCounts result = new JobInstanceCounts();

            DataTableReader reader = sourceTable.CreateDataReader();
            // An empty table returns an object with all three counts left null.
            if (!reader.Read())
            {
                return result;
            }

            if (reader[0] == DBNull.Value)
            {
                // No counts.
                return result;
            }

            // Columns are read by position as active, warning, failed; a row (5, 1, 2) gives
            // ActiveJobs 5, WarningJobs 1, FailedJobs 2. Only column 0 is tested for DBNull, so
            // columns 1 and 2 must hold values Convert.ToInt32 accepts.
            result.ActiveJobs = Convert.ToInt32(reader[0]);
            result.WarningJobs = Convert.ToInt32(reader[1]);
            result.FailedJobs = Convert.ToInt32(reader[2]);

            return result;
        }
        #endregion
    }
}
