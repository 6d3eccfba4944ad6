using System;
using System.Data;
using System.Reflection;
using System.Resources;
using Sage.AOF;
using Sage.Data.AOF;
using Sage.Diagnostics;
using Sage.Threading;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Moves the records an IMoveData describes (its Move XML, checked against Move.xsd) from the
	/// source connection to the destination: each record of the primary table is read with its
	/// related records, validated and transformed by the tables' agents (TableReader); a record
	/// that passes is written to the destination with its related and transformed rows, parents
	/// first, then deleted from the source, children first, and handed to the cleanup agent; one
	/// that fails is kept and its failure goes to the journal. Progress is reported through
	/// ProgressUpdate; the cancelable thread's Cancel stops the move between two records. The
	/// journal is printed (IJournal.Settings) or saved (IJournal.FilePath).
	/// </summary>
	public class MoveService
	{
		public event ProgressUpdateEventHandler ProgressUpdate;

		private readonly ResourceManager _resourceManager = new ResourceManager("Sage.Business.CRE.StringTable", Assembly.GetExecutingAssembly());
		private ThreadManager _thread;
		private string _summary;

		public void SetCancelableThread(ThreadManager thread)
		{
			_thread = thread;
		}

		/// <summary>
		/// What the last move did, as one line (null before a move).
		/// </summary>
		public string MoveSummary()
		{
			return _summary;
		}

		/// <summary>
		/// True when every record was moved.
		/// </summary>
		public bool Move(IMoveData moveData, IJournal journal)
		{
			ArgumentValidator.ValidateNonNullReference(moveData, "moveData", GetType().Name);
			ArgumentValidator.ValidateNonNullReference(journal, "journal", GetType().Name);
			DateTime started = DateTime.Now;
			MoveMetaData metaData = new MoveMetaData(moveData);
			SectionWithLines failures = new SectionWithLines();
			DataAccessor source = new DataAccessor(moveData.Source);
			DataAccessor destination = new DataAccessor(moveData.Destination);
			TableReader reader = new TableReader(source, TableMetaData.CommandType.Source, metaData, failures);
			ValidationFailureHelper refusals = new ValidationFailureHelper(failures);

			Report(MoveAction.Reading, 0, 0, started);
			DataTable primary;
			reader.ReadPrimaryTable(out primary);
			TableMetaData primaryData = metaData.GetTable(primary.TableName);
			int moved = 0;
			int done = 0;
			for (; done < primary.Rows.Count && !Cancelled; done++)
			{
				Report(MoveAction.Moving, primary.Rows.Count, done + 1, started);
				DataSet inserts = new DataSet();
				DataSet deletes = new DataSet();
				try
				{
					if (reader.ReadAndValidateRelatedTables(primaryData, primary.Rows[done], inserts, deletes))
					{
						// Children go into the sets before their parents.
						for (int i = inserts.Tables.Count - 1; i >= 0; i--)
						{
							Update(destination, metaData, inserts.Tables[i], TableMetaData.CommandType.Destination);
						}
						foreach (DataTable table in deletes.Tables)
						{
							foreach (DataRow row in table.Rows)
							{
								row.Delete();
							}
							Update(source, metaData, table, TableMetaData.CommandType.Source);
						}
						Activate(metaData.CleanupAgent, primary.Rows[done], moveData);
						moved++;
					}
				}
				catch (Exception e)
				{
					// A refused write or a failing agent keeps the record; the journal says why.
					string description = reader.GetDescription(primaryData, primary.Rows[done]);
					refusals.AddFailure(e.GetBaseException().Message, description.Length > 0 ? description : Convert.ToString(primary.Rows[done][0]));
				}
			}
			Report(MoveAction.Cleanup, primary.Rows.Count, done, started);
			Activate(metaData.FinalCleanupAgent, null, moveData);

			_summary = string.Format(_resourceManager.GetString("MOVE_SUMMARY"), moved, primary.Rows.Count, FormattingService.ModifyString(journal.DataType, "P"));
			if (done > moved)
			{
				_summary += " " + string.Format(_resourceManager.GetString("NOT_MOVED"), done - moved);
			}
			if (Cancelled)
			{
				_summary += " " + _resourceManager.GetString("CANCELLED");
			}
			WriteJournal(journal, failures, started);

			ProgressUpdateEventArgs end = new ProgressUpdateEventArgs();
			end.RunDone = true;
			OnProgressUpdate(end);
			return !Cancelled && moved == primary.Rows.Count;
		}

		private bool Cancelled
		{
			get { return _thread != null && _thread.CancelRequested; }
		}

		private static void Update(DataAccessor accessor, MoveMetaData metaData, DataTable table, TableMetaData.CommandType type)
		{
			TableMetaData tableData = metaData.GetTable(table.TableName);
			WorkingSet workingSet = new WorkingSet();
			workingSet.AddValue(TableConstants.CommandDataAccessor, accessor);
			workingSet.AddValue(TableConstants.CommandGroup, tableData.CommandGroup(type));
			workingSet.AddValue(TableConstants.CommandName, tableData.CommandName(type));
			workingSet.AddValue(TableConstants.CommandDataTable, table);
			new UpdateTableAgent().Activate(workingSet);
		}

		private static void Activate(IAgent agent, DataRow row, IMoveData moveData)
		{
			if (agent != null)
			{
				WorkingSet workingSet = new WorkingSet();
				if (row != null)
				{
					workingSet.AddValue(TableConstants.RowDataRow, row);
				}
				workingSet.AddValue(TableConstants.RowIMoveData, moveData);
				agent.Activate(workingSet);
			}
		}

		private void Report(MoveAction action, int total, int item, DateTime started)
		{
			ProgressUpdateEventArgs args = new ProgressUpdateEventArgs();
			args.CurrentMoveAction = action;
			args.ProgressBarMaximumValue = total;
			args.ProgressBarCurrentValue = item;
			args.ProgressBarIncrementValue = 1;
			args.ProcessTime = DateTime.Now - started;
			// The time left is estimated from the records moved so far.
			args.DisplayTimeEstimate = item > 1;
			args.TimeEstimate = item > 1 ? (int)(args.ProcessTime.TotalSeconds / (item - 1) * (total - item + 1)) : 0;
			OnProgressUpdate(args);
		}

		private void OnProgressUpdate(ProgressUpdateEventArgs args)
		{
			if (ProgressUpdate != null)
			{
				ProgressUpdate(this, args);
			}
		}

		/// <summary>
		/// The journal: title, data type and selection, the summary, then the records not moved.
		/// </summary>
		private void WriteJournal(IJournal journal, SectionWithLines failures, DateTime started)
		{
			SectionWithLines header = new SectionWithLines();
			header.SetTitle(journal.Title, true);
			header.AddLine(string.Format(_resourceManager.GetString("SELECTION"), journal.DataType, journal.CriteriaDescription));
			header.AddLine(string.Format(_resourceManager.GetString("MOVED_ON"), started));
			header.AddBlankLine();
			SectionWithLines summary = new SectionWithLines();
			summary.AddLine(_summary);
			summary.AddBlankLine();

			JournalService document = new JournalService();
			document.AddHeader(header);
			document.AddSection(summary);
			document.AddSection(failures);
			if (journal.Settings != null)
			{
				try
				{
					document.Print(journal.Settings);
					journal.Status = JournalStatus.SuccessfullyPrinted;
				}
				catch (Exception e)
				{
					ErrorTrace.WriteLine(this, "The move journal was not printed: {0}", e.Message);
					journal.Status = JournalStatus.FailedToPrint;
				}
			}
			else if (journal.FilePath != null && journal.FilePath.Length > 0)
			{
				try
				{
					journal.FilePath = document.SaveToFile(journal.FilePath, true);
					journal.Status = JournalStatus.SuccessfullySaved;
				}
				catch (Exception e)
				{
					ErrorTrace.WriteLine(this, "The move journal was not saved: {0}", e.Message);
					journal.Status = JournalStatus.FiledToSave;
				}
			}
		}
	}
}
