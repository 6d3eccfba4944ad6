/*
 * Tests the stored-procedure methods and command names without any data folder. ScanBridge
 * implements IDataBridge through a RealProxy: every call returns the same table, and the last call
 * message is kept for inspection. Values builds a one-column table V. Aggregate runs an aggregate
 * over a copy of that table inside a new DataSet and reads the single result cell. The last test
 * checks that command names map to "call" strings naming a dll in the same folder as the
 * PathRegistrar assembly.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using NUnit.Framework;
using Sage.LiveCode.CodeSpace;

namespace Sage.Data.CRE.Shared
{
    /// <summary>
    /// The stored-procedure dll 025 with its own LiveCode aggregates, and the 024 command names
    /// that point at it; no data folder: the bridge hands back a table and notes the call.
    /// </summary>
    [TestFixture]
    public class StoredProcedureTests
    {
        /// <summary>An IDataBridge whose every call returns the given table and is kept.</summary>
        class ScanBridge : RealProxy
        {
            /// <summary>
            /// Only the most recent call is kept, because each Invoke overwrites it.
            /// </summary>
            public IMethodCallMessage Call;
            DataTable _table;
            public ScanBridge(DataTable table) : base(typeof(IDataBridge)) { _table = table; }
            public override IMessage Invoke(IMessage msg)
            {
                Call = (IMethodCallMessage)msg;
                // The table is the return value, with no out arguments.
                return new ReturnMessage(_table, null, 0, Call.LogicalCallContext, Call);
            }
        }

        static DataTable Values(params object[] values)
        {
            DataTable table = new DataTable("T");
            // The column type comes from the first value. An empty argument list therefore fails
            // on values[0], and every value must share that type or be DBNull.
            table.Columns.Add("V", values[0].GetType());
            foreach (object v in values) table.Rows.Add(v);
            return table;
        }

        // The aggregate run on a copy of the table over column V; its one result.
        static object Aggregate(Action<DataSet, string> aggregate, DataTable table)
        {
            // The table is copied because a DataTable can belong to only one DataSet, and the
            // table passed in may already belong to one.
            DataSet set = new DataSet { Tables = { table.Copy() } };
            aggregate(set, "V");
            return set.Tables[0].Rows[0][0];
        }

        [Test]
        public void FileExistsCountsTheScannedRows()
        {
            ScanBridge bridge = new ScanBridge(Values("JOB", "JOB"));
            int affected;
            // "JOB" is the file name and "JCM" the extension.
            DataSet result = StoredProcedures.spFileExistsZZFileScanData("JOB", "JCM", (IDataBridge)bridge.GetTransparentProxy(), out affected);

            // Both rows of the scanned table are counted, giving 2 in affected and 2 in
            // COUNT_RESULTS.
            Assert.AreEqual(2, affected);
            Assert.AreEqual(2, result.Tables[0].Rows[0]["COUNT_RESULTS"]);
            // the filter's values go in DataBridge's parameterHash, under the names the filter uses
            Assert.AreEqual("ExecuteScan", bridge.Call.MethodName);
            Assert.AreEqual("JCM", ((Hashtable)bridge.Call.Args[2])["__paramextension"]);
            // Argument 6 of ExecuteScan is the lock action.
            Assert.AreEqual(LockAction.NONE, bridge.Call.Args[6]);
        }

        [Test]
        public void AggregatesReduceADistinctSetToOneValue()
        {
            // The values 2, 9, 4, 4 reduce to 2, 9, 4: three rows.
            DataSet distinct = Distinct.ApplyDistinct(new DataSet { Tables = { Values(2, 9, 4, 4) } });
            Assert.AreEqual(3, distinct.Tables[0].Rows.Count);

            // SUM and AVG come back as double (15.0 and 15/3 = 5.0). MIN and MAX keep the int type
            // of the column.
            Assert.AreEqual(15.0, Aggregate(Aggregates.SUM, distinct.Tables[0]));
            Assert.AreEqual(5.0, Aggregate(Aggregates.AVG, distinct.Tables[0]));
            Assert.AreEqual(2, Aggregate(Aggregates.MIN, distinct.Tables[0]));
            Assert.AreEqual(9, Aggregate(Aggregates.MAX, distinct.Tables[0]));
        }

        [Test]
        public void AggregatesLeaveOutNullValues()
        {
            DataTable values = Values(2, 9, 4);
            // The null row is skipped, so AVG is 15/3 = 5.0 and not 15/4.
            values.Rows.Add(DBNull.Value);
            Assert.AreEqual(15.0, Aggregate(Aggregates.SUM, values));
            Assert.AreEqual(5.0, Aggregate(Aggregates.AVG, values));
            Assert.AreEqual(2, Aggregate(Aggregates.MIN, values));
            Assert.AreEqual(9, Aggregate(Aggregates.MAX, values));
        }

        [Test]
        public void AggregatesSumAndAverageDecimalColumns()
        {
            // Decimal input still gives double results: 2.5 + 4.5 = 7.0, with an average of 3.5.
            Assert.AreEqual(7.0, Aggregate(Aggregates.SUM, Values(2.5m, 4.5m)));
            Assert.AreEqual(3.5, Aggregate(Aggregates.AVG, Values(2.5m, 4.5m)));
        }

        [Test]
        public void CommandNamesMapToCallsIntoTheSharedFolder()
        {
            CommandProvider commands = new CommandProvider();
            // The dll is expected in the same folder as the assembly of PathRegistrar.
            string shared = Path.GetDirectoryName(typeof(Sage.Configuration.PathRegistrar).Assembly.Location);
            string dll = Path.Combine(shared, "Sage.Data.CRE.Shared.DataStoredProcedures.dll");

            // The format is "call <dll>;<type>;<method>" followed by the parameter placeholders.
            Assert.AreEqual("call " + dll + ";Sage.Data.CRE.Shared.StoredProcedures;spFileExistsZZFileScanData [!String:@filename] [!String:@extension]",
                commands.Command("FileExistsNonCorruptOnly"));
            Assert.IsTrue(File.Exists(dll));
            StringAssert.Contains("SystemStoredProcedures.dll;", commands.Command("ApplicationInstalled"));
            // An unknown name gives an empty string.
            Assert.AreEqual("", commands.Command("NoSuchCommand"));
        }
    }
}
