/*
 * Resolves which data file (a table set) a caller should use for a dictionary and file code,
 * recording the outcome in a status, the chosen name and any exception. Resolve is the entry
 * point: it narrows a multi-class code through a selection form, then takes the default name,
 * picks the only match, or prompts with TableSetAskName. When creation is allowed, missing files
 * are first checked against the corrupt-file scan table and then created through an entity
 * command. A non-empty FileName skips all of this, and a successful resolve fills FileName in.
 */
using System;
using System.IO;
using System.Data;
using System.Collections;
using System.Collections.Specialized;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;

using Sage.Diagnostics;
using Microsoft.Win32;
using Sage.Data.AOF;
using Sage.Business.CRE;
using Sage.Data.CRE;
using Sage.Business;
using Sage.Business.AOF;

namespace Sage.Presentation.CRE
{
	/// <summary>
	/// Designer-hidden component, so it can sit on a form and be configured through properties
	/// before Resolve runs.
	/// </summary>
	[DesignTimeVisible(false)]
	[ToolboxItem(false)]
	public class TableSetResolver : System.ComponentModel.Component
	{
		/// <summary>
		/// A non-empty value makes Resolve return BypassResolved at once; after a successful
		/// resolve it holds the full name, so later Resolve calls bypass too.
		/// </summary>
		string _fileName = "";
		string dictionary;
		/// <summary>
		/// Bit mask of file classes, or 0 for every class; Resolve may narrow it to a single class
		/// code.
		/// </summary>
		int code;
		bool creatable;
		bool noCancel;
		bool optional;
		string createCommand;
		string createCommandNameParameter;
		StringCollection baseTableNames;
		IConnectionInfo connectionInfo;

		ResolveStatus status;
		Exception resolvedException;
		TableSetName resolvedName;

		public TableSetResolver()
		{
			status = ResolveStatus.Unresolved;
			baseTableNames = new StringCollection();
			// Without an argument the component uses the current accounting connection.
			connectionInfo = Sage.Data.CRE.CurrentConnectionInfo.GetAccountingInfo();
		}

		public TableSetResolver(IConnectionInfo connectionInfo)
		{
			this.connectionInfo = connectionInfo;
			status = ResolveStatus.Unresolved;
			baseTableNames = new StringCollection();
		}

		public TableSetResolver(string dictionary, int code, IConnectionInfo connectionInfo)
		{
			this.connectionInfo = connectionInfo;
			status = ResolveStatus.Unresolved;
			this.dictionary = dictionary;
			this.code = code;
			baseTableNames = new StringCollection();
		}

		public string FileName
		{
			get { return _fileName; }
			set { _fileName = value; }
		}

		public string Dictionary
		{
			get { return dictionary; }
			set { dictionary = value; }
		}

		public int Code
		{
			get { return code; }
			set { code = value; }
		}

		[DefaultValue(false)]
		public bool Creatable 
		{ 
			get { return creatable; }
			set { creatable = value; }
		}

		[DefaultValue(false)]
		public bool NoCancel 
		{ 
			get { return noCancel; }
			set { noCancel = value; }
		}

		[DefaultValue(false)]
		public bool Optional 
		{ 
			get { return optional; }
			set { optional = value; }
		}

		[Browsable(false)]
		public StringCollection BaseTableNames 
		{ 
			get { return baseTableNames; }
		}

		[DefaultValue(null)]
		public string CreateCommand
		{ 
			get { return createCommand; }
			set { createCommand = value; }
		}

		[DefaultValue(null)]
		public string CreateCommandNameParameter
		{ 
			get { return createCommandNameParameter; }
			set { createCommandNameParameter = value; }
		}

		[Browsable(false)]
		public IConnectionInfo ConnectionInfo 
		{ 
			get { return connectionInfo; }
			set { connectionInfo = value; }
		}

		[Browsable(false)]
		public bool IsResolved 
		{ 
			get { return status == ResolveStatus.Resolved; }
		}

		[Browsable(false)]
		public ResolveStatus Status 
		{ 
			get { return status; }
		}

		[Browsable(false)]
		public Exception ResolvedException
		{ 
			get { return resolvedException; }
		}

		[Browsable(false)]
		public TableSetName ResolvedName 
		{ 
			get 
			{
				// Any other status, including BypassResolved, makes this throw, carrying the
				// captured resolve exception as the inner exception.
				if (status != ResolveStatus.Resolved)
					throw new NullReferenceException("TableSet is not resolved.", resolvedException);
				return resolvedName; 
			}
		}

		[Browsable(false)]
		public string[] ResolvedTableNames  
		{ 
			get 
			{ 
				if (status != ResolveStatus.Resolved)
					throw new NullReferenceException("TableSet is not resolved.", resolvedException);
				// Each base table name is mapped through the resolved name, keeping the order of
				// BaseTableNames.
				string[] resolvedTableNames = new string[baseTableNames.Count];
				for (int i = 0; i < resolvedTableNames.Length; ++i)
					resolvedTableNames[i] = resolvedName.TableName(baseTableNames[i]);
				return resolvedTableNames; 
			}
		}

		/// <summary>
		/// Handles TableSetAskName.ValidateSelectedName; an existing name is accepted unchanged,
		/// and e.Cancel is set whenever a missing name is refused or its creation is declined.
		/// </summary>
		void ValidateName(object sender, System.ComponentModel.CancelEventArgs e)
		{
			TableSetAskName askName = sender as TableSetAskName;
			TableSetName name = askName.ClassNames.FindName(askName.SelectedName);
			if (name != null)
				return;

			if (askName != null)
			{
				if (Creatable)
				{
					bool okToAsk = true;
					try
					{
						// A matching corrupt-file entry throws here, which blocks creation and
						// shows its message instead of the create prompt.
						CorruptFileCheck(askName.SelectedName, askName.ClassNames.Description);
					}
					catch (ResolveGeneralException ex)
					{
						okToAsk = false;

						// the user may not create this file
						e.Cancel = true;
						MessageBox.Show(askName,ex.Message,"", MessageBoxButtons.OK, MessageBoxIcon.Warning);
					}

					// Prompt
					if (okToAsk)
					{
						string m = String.Format("{0}{1}File not found. Okay to create?", askName.SelectedNameWithExtension, Environment.NewLine + Environment.NewLine);
						if (DialogResult.Yes == MessageBox.Show(askName, m, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
						{
							// Creating the file refreshes ClassNames, so the dialog's later
							// lookups can find the new name.
							DoCreate(askName.ClassNames, askName.SelectedName);
						}
						else
						{
							e.Cancel = true;
						}
					}
				}
				else
				{
					string m = String.Format("{0}{1}File not found.", askName.SelectedNameWithExtension, Environment.NewLine + Environment.NewLine);
					MessageBox.Show(askName, m, "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
					e.Cancel = true;
				}
			}
		}

		TableSetName PromptName(TableSetClassNames classNames, TableSetName[] names)
		{
			// Prompt
			TableSetAskName askName = new TableSetAskName();
			askName.ClassNames = classNames;
			askName.Names = names;
			askName.NoCancel = noCancel;

			// Hooked before ShowDialog so every selection is checked while the dialog is open.
			askName.ValidateSelectedName += new System.ComponentModel.CancelEventHandler(this.ValidateName);

			askName.Ready(code);
			if (DialogResult.OK == askName.ShowDialog())
				status = ResolveStatus.Resolved;
			else
				status = ResolveStatus.Cancelled;
			// The selection is returned even on cancel; Resolve discards it when status is
			// Cancelled.
			return askName.SelectedTableSetName;
		}

		void VerifyExtension(ref string name)
		{
			// A name without an extension gets the dictionary, in the case the file scan looks for
			// (*.DAT, case-sensitive on Linux). For example, ACME with DAT becomes ACME.DAT.
			if (!Path.HasExtension(name))
				name = Path.ChangeExtension(name, Dictionary);
		}

		void DoCreate(TableSetClassNames classNames, string name)
		{
			ArgumentValidator.ValidateNonNullReference(name, "name", "TableSetResolver");

			Hashtable parameters = new Hashtable();

			// Parameters are filled only when the resolve has not been cancelled.
			if (status != ResolveStatus.Cancelled)
			{
				VerifyExtension(ref name);
				parameters["@name"] = name;
				parameters["@dictionary"] = classNames.Dictionary;
			
				// The code must be at least 1; the 0 meaning all classes is not a valid code for
				// creation.
				ArgumentValidator.ValidateMinIntegerValue(code, "code", "TableSetResolver", 1);
				parameters["@fileCode"] = code;
			}

			string command = createCommand;
			// An empty CreateCommand falls back to a category:command string for the entity
			// service.
			if (command == null || command == String.Empty)
			{
				string categoryName = "Sage_Business_CRE_Entity_Commands";
				string commandName = "CreateFile";
				command = string.Format("{0}:{1}", categoryName, commandName);
			}

			EntityService entityService = new EntityService(connectionInfo);
			entityService.Execute(command, parameters);

			// Refreshing is required so the FindName call that follows the creation sees the new
			// file.
			classNames.Refresh();
		}

		public void Resolve()
		{
			// if FileName is set, bypass resolution
			if (_fileName.Length > 0)
			{
				status = ResolveStatus.BypassResolved;
				return;
			}

			// Unresolved...
			status = ResolveStatus.Unresolved;
			// Cleared first so results of an earlier resolve cannot leak into this one.
			resolvedName = null;
			resolvedException = null;

			try
			{
				// Get file info...
				TableSetClassNames classNames = new TableSetClassNames(dictionary);
				// May show a selection form; cancelling it throws ResolveCancelException, caught
				// below as Cancelled.
				code = GetFileCode(code, classNames);
				TableSetName[] names = classNames.SelectNames(code);

				// Not Available...
				if (names.Length == 0 && !Creatable)
				{
					// Nothing exists and nothing may be created, so no dialog is shown.
					status = ResolveStatus.NotAvailable;
				}
					// Defaulted
				else if (!classNames.AskName)
				{
					// Without asking, the default is the first name for the code; if it is missing
					// it is created when Creatable, otherwise NotAvailable.
					string defaultedName = classNames.CodeNames(code)[0];
					resolvedName = classNames.FindName(defaultedName);
					// If it's in the list, we're done
					if (resolvedName != null)
					{
						status = ResolveStatus.Resolved;
					}
					else
					{
						// Before creating check for corrupt files
						CorruptFileCheck(defaultedName, classNames.Description);

						if (Creatable)
						{
							DoCreate(classNames, defaultedName);
							resolvedName = classNames.FindName(defaultedName);
							status = ResolveStatus.Resolved;
						}
						else
							status = ResolveStatus.NotAvailable;
					}
				}
					// Auto Select
				else if (names.Length == 1 && !Creatable)
				{
					// With exactly one existing file and no creation allowed there is nothing to
					// choose, so it is picked without a dialog.
					resolvedName = names[0];
					status = ResolveStatus.Resolved;
				}
					// Prompt
				else
				{
					// Every remaining case, such as several files or creation allowed, goes to the
					// dialog, which sets the status itself.
					TableSetName name = PromptName(classNames, names);
					if (status != ResolveStatus.Cancelled)
						resolvedName = name;
				}
			}
			catch (ResolveCancelException ex)
			{
				status = ResolveStatus.Cancelled;
				resolvedException = ex;
			}
			catch (Exception ex)
			{
				// Any other failure, including a corrupt-file hit or an illegal code, ends as
				// Error with the exception kept for callers.
				status = ResolveStatus.Error;
				resolvedException = ex;
			}

			if (resolvedName != null && status == ResolveStatus.Resolved)
			{
				_fileName = resolvedName.FullName;
			}
		}

		/// <summary>
		/// Returns the code unchanged when it names one class; otherwise the user picks one class
		/// from a form and its code is returned.
		/// </summary>
		int GetFileCode(int code_in, TableSetClassNames classNames)
		{
			string[] codeNames = classNames.CodeNames(code_in);
		
			if (NumDerivedCodes(code_in, classNames) == 1)
				return code;
			FileSelectionForm fileSelector = new FileSelectionForm(classNames, code_in);
			if (DialogResult.OK == fileSelector.ShowDialog())
			{
				string selectedCodeName = fileSelector.SelectedName;
				return classNames.Code(selectedCodeName);
			}
			else
				throw new ResolveCancelException();
		}

		/// <summary>
		/// Code 0 counts every class; otherwise set bits below classNames.Length are counted. With
		/// 3 classes, code 5 (binary 101) gives 2, so a form is shown; code 4 gives 1; code 8 gives
		/// 0 and throws.
		/// </summary>
		int NumDerivedCodes(int code_in, TableSetClassNames classNames)
		{
			int numDerivedCodes = 0;
			if (code_in == 0)
			{
				numDerivedCodes = classNames.Length;
			}
			else
            {
                for (short bit = 0; bit < classNames.Length; bit++)
                {
                    if ((code_in & (1 << bit)) != 0)
                        numDerivedCodes++;
                }

                if (numDerivedCodes == 0)
                    throw new ResolveGeneralException(this, "Illegal file code");
            }
			return numDerivedCodes;
		}

		//	 determine if it's a corrupt file
		void CorruptFileCheck(string fileName, string fileDescription)
		{			
			// Check for corrupt file
			DataTable dt = null;
			try
			{
				// The query uses the current accounting connection, not the connectionInfo field.
				DataAccessor da = new DataAccessor(Sage.Data.CRE.CurrentConnectionInfo.GetAccountingInfo(), DataAccessor.RawCommandsGroup);
				dt = da.GetDataTable(string.Format("SELECT FULLNAME, FILENAME, EXTENSION FROM ZZ_FILE_SCAN_CORRUPT_DATA "
					+ " WHERE FILENAME='{0}' AND EXTENSION='{1}'", EscapeSqlLiteral(fileName), EscapeSqlLiteral(this.dictionary)));
			}
				// Swallow all exceptions, since this is only a hint
			catch(Exception) 
			{
			}

			// Only the first matching row feeds the message.
			if (dt != null && dt.Rows.Count > 0)
			{
				DataRow dr = dt.Rows[0];
				// The first two characters of the stored extension, upper-cased, start the warning
				// text.
				string fileExtensionHack = ((string)dr["EXTENSION"]).Substring(0, 2).ToUpper();

				string fullFileName = (string)dr["FULLNAME"];
				string message = string.Format("{0} {1} {2} may be corrupt.{3}{3}Use File Doctor.{3}{3}{4}", fileExtensionHack, fileDescription, 
					"data file", Environment.NewLine, fullFileName);
				// Callers treat this as a refusal: ValidateName shows it as a warning, and Resolve
				// records it as Error.
				throw new ResolveGeneralException(this, message);
			}
		}

		static string EscapeSqlLiteral(string value)
		{
			// Doubles single quotes so the value stays inside its SQL literal, for example A'B
			// becomes A''B; null passes through unchanged.
			return value == null ? value : value.Replace("'", "''");
		}
	}

	/// <summary>
	/// BypassResolved means FileName was already set and no lookup ran; IsResolved is true only for
	/// Resolved.
	/// </summary>
	public enum ResolveStatus
	{
		Unresolved, Resolved, NotAvailable, Cancelled, Error, BypassResolved
	}
}
