/*
 * Tests how RowManagementAgent.Activate reacts to gaps in its setup: no table, no source table
 * name, no connection, or only one kind of connection. The failure tests throw a marker exception
 * right after Activate, so reaching the marker means Activate returned normally. The success tests
 * have no try block and fail on any exception.
 */
using System;

using NUnit.Framework;

using System.Data;
using Sage.AOF;
using Sage.Data.AOF;
using Sage.Configuration;
using Sage.Business.AOF;
using Sage.Data.CRE;

namespace Sage.Business.CRE.Tests
{
	[TestFixture]
	public class Test_RowManagementAgent
	{
		[Test]
		public void TestActivation_NoTableNameOrDataSet_ThrowsDataException()
		{
			try
			{
				RowManagementAgent agent = new RowManagementAgent();
				WorkingSet workingSet = new WorkingSet();

				agent.Activate(workingSet);
				// Reached only if Activate returns normally.
				throw new System.Exception("NO");
			}
			catch (System.Exception e)
			{
				// The "NO" marker is rethrown; any other exception without an inner exception is
				// not. One with an inner
				// exception passes only if that is a DataException with the message "Table Not
				// Found".
				if(e.Message == "NO")
				{
					throw e;
				}
				if(e.InnerException != null)
				{
					if(e.InnerException.GetType() != typeof(System.Data.DataException) ||
						e.InnerException.Message != "Table Not Found")
					{
					throw e;
					};
				}
			}
		}

		[Test]
		public void TestActivation_NoSourceTableName_ThrowsDataException()
		{
			try
			{
				CurrentConnectionInfo.SetAccountingInfo(
					new AccountingConnectionInfo(PathRegistrar.ResolveUrl(@"tsPath://TestData/Construction"))	);


				DataTable dataTable = new DataTable();
				RowManagementAgent agent = new RowManagementAgent();
				WorkingSet workingSet = new WorkingSet();
				// The value of agent.TableName serves as the working-set key, so the table sits
				// where the agent looks for it; no source table name is given.
				workingSet.AddValue(agent.TableName,dataTable);
				agent.Activate(workingSet);
				throw new System.Exception("fdsa");
			}
			catch (System.Exception e)
			{
				if(e.Message == "fdsa")
				{
					throw e;
				}
			}
		}

		[Test]
		public void TestActivation_BareMiniumForSuccess_Oops_Forgot_theDataConnection()
		{
			try
			{
				DataTable dataTable = new DataTable();
				RowManagementAgent agent = new RowManagementAgent();
				WorkingSet workingSet = new WorkingSet();
				workingSet.AddValue(agent.TableName,dataTable);
				// Here the source table name is stored in the working set under the key
				// agent.SourceTableName instead of being set on the agent. No connection is set in
				// this test.
				workingSet.AddValue(agent.SourceTableName,"GLM_MASTER_ACCOUNT");
				agent.Activate(workingSet);
				throw new System.Exception("fdsa");
			}
			catch (System.Exception e)
			{
				if(e.Message == "fdsa")
				{
					throw e;
				}
			}
		}

		[Test]
		public void TestActivation_BareMiniumForSuccess_SystemConnectionOnly()
		{
			// Only a system connection is set here; this test sets no accounting connection.
			CurrentConnectionInfo.SetSystemInfo(new SystemConnectionInfo());

			DataTable dataTable = new DataTable();
			RowManagementAgent agent = new RowManagementAgent();
			WorkingSet workingSet = new WorkingSet();
			workingSet.AddValue(agent.TableName,dataTable);
			// Unlike the test above, the source table name is assigned to the agent's property.
			agent.SourceTableName = "GLM_MASTER_ACCOUNT";
			agent.Activate(workingSet);

		}

		[Test]
		public void TestActivation_BareMiniumForSuccess_DataConnectionOnly()
		{
			CurrentConnectionInfo.SetAccountingInfo(
				new AccountingConnectionInfo(PathRegistrar.ResolveUrl(@"tsPath://TestData/Construction"))	);


			DataTable dataTable = new DataTable();
			RowManagementAgent agent = new RowManagementAgent();
			WorkingSet workingSet = new WorkingSet();
			workingSet.AddValue(agent.TableName,dataTable);
			agent.SourceTableName = "GLM_MASTER_ACCOUNT";
			agent.Activate(workingSet);

		}
	}
}
