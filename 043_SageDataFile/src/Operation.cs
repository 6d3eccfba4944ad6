/*
 * Runs a file operation in two phases: Validate checks the file set and records problems as
 * condition bits, and Execute does the work only once validation has left the operation valid.
 * Validate runs an optional scan and then the corrupt-data, overwrite, in-use and free-space
 * checks in that order. It journals each step and raises ConditionValidation at the start and end
 * of each one. Subclasses supply GetSummary and DoOperation and override the scan, check and
 * free-space hooks they need. Cancellation is polled through an optional ICancelableThread, and
 * both phases raise InvokeComplete when they finish, except after a cancel.
 */
using System;
using System.ComponentModel;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;
using Sage.Common;


namespace Sage.Data.File
{
    public abstract class Operation
    {
        /// <summary>
        /// Starts in the NotValidated state with only the Scan condition pending, so the first
        /// Validate always scans before any check. The progress and condition-validation args are
        /// created once here and reused for every event raised later.
        /// </summary>
        public Operation()
        {
            _progress = new ProgressEventArgs();
            _condValid = new ConditionValidationEventArgs();
            _journal = new Journal();
            _files = new FileSet();
            _timer = new Sage.Common.QueryPerfTimer();
            Invalidate();

            resourceManager = new ResourceManager("Sage.Data.File.Strings", Assembly.GetExecutingAssembly());
        }

        
        // Journal
        //
        public Journal Journal
        {
            get { return _journal; }
        }


        // Validation State
        //
        public bool Valid
        {
            // Execute refuses to run, and Summary withholds the subclass summary, unless this is
            // true.
            get
            {
                lock (this)
                {
                    return ((_state == ValidationState.Validated) && (_conds == OpConditions.AllResolved));
                }
            }
        }

        public OpConditions Conditions
        {
            get
            {
                lock (this)
                {
                    return _conds;
                }
            }
        }

        public ValidationState State
        {
            get
            {
                lock (this)
                {
                    return _state;
                }
            }
        }


        // Cancelable Threads
        //
        public ICancelableThread CancelableThread
        {
            // Subclasses may hand the same cancel source on to their helpers, as RenameOp does for
            // its mover.
            set
            {
                _cancelableThread = value;
            }

            get
            {
                return _cancelableThread;
            }
        }

        /// <summary>
        /// Polls the attached thread for a cancel request. Each long step calls this after its work
        /// and unwinds early when it returns true. With no thread attached the answer is always
        /// false.
        /// </summary>
        public bool TerminateOperation()
        {
            bool ret = false;

            if (_cancelableThread != null)
            {
                ret = _cancelableThread.HasThreadBeenAskedToCancel();
            }

            return ret;
        }


        /// <summary>
        /// Has the CancelEventHandler shape so it can be attached to a helper's cancel event. It
        /// overwrites e.Cancel with the current cancel request.
        /// </summary>
        public void CancelOperation(object sender, System.ComponentModel.CancelEventArgs e)
        {
            e.Cancel = false;
            if (TerminateOperation())
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// True only when every bit in conds is set. Asking for Scan plus InUse fails while only
        /// Scan is set, and passing no bits returns true.
        /// </summary>
        public bool HasConditions(OpConditions conds)
        {
            lock (this)
            {
                return ((conds & _conds) == conds);
            }
        }

        /// <summary>
        /// Sets or clears the given bits and then recomputes the state from what remains: with no
        /// bit left the state becomes Validated, otherwise PartiallyValidated. Both changes happen
        /// under one lock, so the getters never see a state that disagrees with the bits.
        /// </summary>
        private void SetConditions(bool hasConds, OpConditions conds)
        {
            lock (this)
            {
                if (hasConds)
                {
                    _conds |= conds;
                }
                else
                {
                    _conds &= ~conds;
                }

                if (_conds == 0)
                {
                    _state = ValidationState.Validated;
                }
                else
                {
                    _state = ValidationState.PartiallyValidated;
                }
            }
        }
        /// <summary>
        /// Returns to the starting point of NotValidated with only Scan pending, which forces a
        /// rescan on the next Validate.
        /// </summary>
        protected void Invalidate()
        {
            _state = ValidationState.NotValidated;
            _conds = OpConditions.Scan;
        }
        /// <summary>
        /// Besides resetting validation, this empties the file set and lets subclasses drop
        /// destination data, so the next Validate starts from a fresh scan. RenameOp overrides it
        /// to keep its file set.
        /// </summary>
        public virtual void Reset()
        {
            Invalidate();
            InvalidateFiles();
            InvalidateDestinationFiles();
        }


        // Files
        // 
        public FileSet Files
        {
            get
            {
                return _files;
            }
        }
        protected virtual void InvalidateFiles()
        {
            _files.Clear();
        }

        /// <summary>
        /// Returns null in the base; operations with a destination override this.
        /// </summary>
        public virtual FileSet ComputeDestinationFiles()
        {
            return null;
        }

        protected virtual void InvalidateDestinationFiles()
        {
            // Nothing in place - override if needed.
        }



        public virtual void SyncSourceSkipFlag()
        {
            // Nothing in place - override if needed.
        }

        public virtual void SyncDestinationSkipFlag()
        {
            // Nothing in place - override if needed.
        }


        // FilesByConditions
        //
        public IFileSystemNode[] FilesByConditions(OpConditions conds)
        {
            // Returns the nodes whose attributes carry the given condition, for example every node
            // a check flagged InUse.
            return _files.Match(new FileContextMatch[] { Match.Conditions(conds) });
        }


        // Validate
        //
        public void Validate()
        {
            // Everything runs inside one try. A failure in any step is journaled and reported as
            // an Exception condition instead of reaching the caller, and the bits set by earlier
            // steps stay as they were.
            try
            {
                Journal.Message("Validating input.", JournalLevel.Detail);
                // This outer indent is undone at the end, in the outer catch, or by the second
                // DecrementLevel on each cancel path, so the journal depth returns to where it
                // started.
                Journal.IncrementLevel(JournalLevel.Detail);
                // AllResolved with start true tells listeners the whole pass has begun; the
                // matching end event follows all the checks.
                OnConditionValidation(OpConditions.AllResolved, true, false);

                // Check for scan conditions
                //
                if (HasConditions(OpConditions.Scan))
                {
                    // The scan runs only while the Scan bit is set, that is after construction or
                    // Invalidate. Later passes reuse the file set it built.
                    try
                    {
                        _timer.Reset();
                        Journal.Message("Scanning file system.", JournalLevel.Detail);
                        Journal.IncrementLevel(JournalLevel.Detail);
                        OnConditionValidation(OpConditions.Scan, true, false);
                        DoScan();
                        // A cancel returns at once and leaves the Scan bit set, so the next
                        // Validate scans again; it also skips InvokeComplete.
                        if (TerminateOperation())
                        {
                            Journal.DecrementLevel(JournalLevel.Detail);
                            Journal.DecrementLevel(JournalLevel.Detail);
                            Journal.Message("Cancelled validation.\n", JournalLevel.Detail);
                            return;
                        }
                        // Clearing Scan recomputes the state through SetConditions. The bits of
                        // the later checks still hold their values from any earlier pass until
                        // each step rewrites its own.
                        SetConditions(false, OpConditions.Scan);
                        OnConditionValidation(OpConditions.Scan, false, false);
                        Journal.DecrementLevel(JournalLevel.Detail);
                        Journal.Message(string.Format("File system scan complete. ({0})", _timer.Interval), JournalLevel.Verbose);
                    }
                    catch
                    {
                        Journal.DecrementLevel(JournalLevel.Detail);
                        Journal.Message("File system scan did not complete.", JournalLevel.Detail);
                        // The step's catch undoes only its own indent and rethrows; the outer
                        // catch undoes the outer one.
                        throw;
                    }
                }
                else
                {
                    Journal.Message("File system scan is not necessary.", JournalLevel.Detail);
                    // An end event is still raised for a skipped scan, so listeners see every step
                    // finish.
                    OnConditionValidation(OpConditions.Scan, false, false);
                }

                // Check for corrupt data
                //
                try
                {
                    _timer.Reset();
                    Journal.Message("Validating data files.", JournalLevel.Detail);
                    Journal.IncrementLevel(JournalLevel.Detail);
                    OnConditionValidation(OpConditions.CorruptData, true, false);
                    // false asks for a full check of every data file rather than a recheck of
                    // those already flagged.
                    bool hasCond = DoValidateCorruptData(false);
                    if (TerminateOperation())
                    {
                        Journal.DecrementLevel(JournalLevel.Detail);
                        Journal.DecrementLevel(JournalLevel.Detail);
                        Journal.Message("Cancelled validation.\n", JournalLevel.Detail);
                        return;
                    }
                    // The listing runs before the bit is stored and reads the per-node conditions
                    // that the check has just written.
                    JournalizeCorruptFiles(hasCond);
                    SetConditions(hasCond, OpConditions.CorruptData);
                    OnConditionValidation(OpConditions.CorruptData, false, hasCond);
                    Journal.DecrementLevel(JournalLevel.Detail);
                    Journal.Message(string.Format("Data file validation complete. ({0})", _timer.Interval), JournalLevel.Verbose);
                }
                catch
                {
                    Journal.DecrementLevel(JournalLevel.Detail);
                    Journal.Message("Data file validation did not complete.", JournalLevel.Detail);
                    throw;
                }

                // Check for overwrite
                //
                try
                {
                    _timer.Reset();
                    Journal.Message("Checking for files that will be overwritten.", JournalLevel.Detail);
                    Journal.IncrementLevel(JournalLevel.Detail);
                    OnConditionValidation(OpConditions.Overwrite, true, false);
                    bool hasCond = DoValidateOverwrite(false);
                    if (TerminateOperation()) {
                        Journal.DecrementLevel(JournalLevel.Detail);
                        Journal.DecrementLevel(JournalLevel.Detail);
                        Journal.Message("Cancelled validation.\n", JournalLevel.Detail);
                        return;
                    }
                    JournalizeOverwrite(hasCond);
                    SetConditions(hasCond, OpConditions.Overwrite);
                    OnConditionValidation(OpConditions.Overwrite, false, hasCond);
                    Journal.DecrementLevel(JournalLevel.Detail);
                    Journal.Message(string.Format("Overwrite check complete. ({0})", _timer.Interval), JournalLevel.Verbose);
                }
                catch
                {
                    Journal.DecrementLevel(JournalLevel.Detail);
                    Journal.Message("Overwrite check did not complete.", JournalLevel.Detail);
                    throw;
                }

                // Check for file in use
                //
                try
                {
                    _timer.Reset();
                    Journal.Message("Checking for files in use.", JournalLevel.Detail);
                    Journal.IncrementLevel(JournalLevel.Detail);
                    OnConditionValidation(OpConditions.InUse, true, false);
                    // Covers the source files and, through the destination hook, any target files.
                    bool hasCond = DoValidateInUse(false);
                    if (TerminateOperation())
                    {
                        Journal.DecrementLevel(JournalLevel.Detail);
                        Journal.DecrementLevel(JournalLevel.Detail);
                        Journal.Message("Cancelled validation.\n", JournalLevel.Detail);
                        return;
                    }
                    JournalizeInUse(hasCond);
                    SetConditions(hasCond, OpConditions.InUse);
                    OnConditionValidation(OpConditions.InUse, false, hasCond);
                    Journal.DecrementLevel(JournalLevel.Detail);
                    Journal.Message(string.Format("In use check complete. ({0})", _timer.Interval), JournalLevel.Verbose);
                }
                catch
                {
                    Journal.DecrementLevel(JournalLevel.Detail);
                    Journal.Message("In use check did not complete.", JournalLevel.Detail);
                    throw;
                }


                // Check for free space
                //
                try
                {
                    _timer.Reset();
                    Journal.Message("Checking for available space.", JournalLevel.Detail);
                    Journal.IncrementLevel(JournalLevel.Detail);
                    OnConditionValidation(OpConditions.FreeSpace, true, false);
                    // Compares the required space with the free space from GetFreeSpaceValues; the
                    // arithmetic is in DoValidateFreeSpace.
                    bool hasCond = DoValidateFreeSpace(false);
                    if (TerminateOperation())
                    {
                        Journal.DecrementLevel(JournalLevel.Detail);
                        Journal.DecrementLevel(JournalLevel.Detail);
                        Journal.Message("Cancelled validation.\n", JournalLevel.Detail);
                        return;
                    }
                    // Logs the required and available figures whatever the result.
                    JournalizeFreeSpace(hasCond);
                    SetConditions(hasCond, OpConditions.FreeSpace);
                    OnConditionValidation(OpConditions.FreeSpace, false, hasCond);
                    Journal.DecrementLevel(JournalLevel.Detail);
                    Journal.Message(string.Format("Available space check complete. ({0})", _timer.Interval), JournalLevel.Verbose);
                }
                catch
                {
                    Journal.DecrementLevel(JournalLevel.Detail);
                    Journal.Message("Available space check did not complete.", JournalLevel.Detail);
                    throw;
                }

                // Adjust result state
                //
                if (_conds == 0)
                {
                    // Applies the same rule as SetConditions again so that the final state is
                    // written to the journal.
                    _state = ValidationState.Validated;
                    Journal.Message("Validation state set to Validated.", JournalLevel.Verbose);
                }
                else
                {
                    _state = ValidationState.PartiallyValidated;
                    Journal.Message("Validation state set to Partially Validated.", JournalLevel.Verbose);
                }

                // Finish
                //
                OnConditionValidation(OpConditions.AllResolved, false, Valid);
                Journal.DecrementLevel(JournalLevel.Detail);
                Journal.Message("Validation successfully completed.\n", JournalLevel.Detail);
            }
            catch (System.Exception ex)
            {
                // The state and bits are not rolled back here. Listeners learn of the failure
                // through an Exception condition with hasCond true.
                Journal.DecrementLevel(JournalLevel.Detail);
                Journal.Message("", JournalLevel.Detail);
                Journal.Message("Validation did not complete.", JournalLevel.Summary);
                Journal.Error(ex.Message);
                OnConditionValidation(OpConditions.Exception, false, true);
            }

            // Reached after success or failure, but not after a cancel, because those paths return
            // earlier.
            OnInvokeComplete();
        }

        /// <summary>
        /// With the condition set, this lists the data-file nodes flagged CorruptData at Verbose,
        /// one Detail level in. Otherwise it writes a single all-clear line.
        /// </summary>
        void JournalizeCorruptFiles(bool hasCond)
        {
            if (hasCond == false)
            {
                Journal.Message("All data files are valid.", JournalLevel.Verbose);
            }
            else
            {
                Journal.Message("The following data files are corrupt:", JournalLevel.Verbose);
                Journal.IncrementLevel(JournalLevel.Detail);
                IFileSystemNode[] nodes = Files.Match(new FileContextMatch[] { Match.DataFileNode,
                                                                                Match.CorruptDataCondition });

                for (int i = 0; i < nodes.Length; i++)
                {
                    Journal.Message(nodes[i].Name.FullName, JournalLevel.Verbose);
                }
                Journal.DecrementLevel(JournalLevel.Detail);
            }
        }

        /// <summary>
        /// Same pattern for plain and data-file nodes flagged Overwrite.
        /// </summary>
        void JournalizeOverwrite(bool hasCond)
        {
            if (hasCond == false)
            {
                Journal.Message("No files will overwrite.", JournalLevel.Verbose);
            }
            else
            {
                Journal.Message("The following files will overwrite:", JournalLevel.Verbose);
                Journal.IncrementLevel(JournalLevel.Detail);
                IFileSystemNode[] nodes = Files.Match(new FileContextMatch[] { Match.Or(new FileContextMatch[]{Match.DataFileNode, Match.FileNode}),
                                                                                                                                                Match.OverwriteCondition });
                for (int i = 0; i < nodes.Length; i++)
                {
                    Journal.Message(nodes[i].Name.FullName, JournalLevel.Verbose);
                }
                Journal.DecrementLevel(JournalLevel.Detail);
            }
        }

        void JournalizeInUse(bool hasCond)
        {
            if (hasCond == false)
            {
                Journal.Message("No files are in use.", JournalLevel.Verbose);
            }
            else
            {
                Journal.Message("The following files are in use:", JournalLevel.Verbose);
                Journal.IncrementLevel(JournalLevel.Detail);
                IFileSystemNode[] nodes = Files.Match(new FileContextMatch[] { Match.Or(new FileContextMatch[]{Match.DataFileNode, Match.FileNode}),
                                                                                                                                                Match.InUseCondition });
                for (int i = 0; i < nodes.Length; i++)
                {
                    Journal.Message(nodes[i].Name.FullName, JournalLevel.Verbose);
                }
                Journal.DecrementLevel(JournalLevel.Detail);
            }
        }

        /// <summary>
        /// Ignores hasCond and always logs both figures, as formatted by GetRequiredSpace and
        /// GetAvailableSpace.
        /// </summary>
        void JournalizeFreeSpace(bool hasCond)
        {
		    string sourceStr;
            string sourceUnits;
            GetRequiredSpace(out sourceStr, out sourceUnits);
            string freeStr;
            string freeUnits;
            GetAvailableSpace(out freeStr, out freeUnits);

            Journal.Message(string.Format("Space required: {0}{1}", sourceStr, sourceUnits), JournalLevel.Verbose);
            Journal.Message(string.Format("Available space: {0}{1}", freeStr, freeUnits), JournalLevel.Verbose);
        }

        // Revalidate
        //
        public void Revalidate()
        {
            // Rechecks the four conditions with revalidate true, in a different order from
            // Validate and without scanning, journaling or raising events. A Scan bit that is
            // still set keeps the state PartiallyValidated.
            RevalidateOverwrite();
            RevalidateInUse();
            RevalidateCorruptData();
            RevalidateFreeSpace();
        }
        /// <summary>
        /// Each of these runs one hook in recheck mode and stores its bit, which also recomputes
        /// the state.
        /// </summary>
        public void RevalidateInUse()
        {
            bool hasCond = DoValidateInUse(true);
            SetConditions(hasCond, OpConditions.InUse);
        }
        public void RevalidateOverwrite()
        {
            bool hasCond = DoValidateOverwrite(true);
            SetConditions(hasCond, OpConditions.Overwrite);
        }
        public void RevalidateCorruptData()
        {
            bool hasCond = DoValidateCorruptData(true);
            SetConditions(hasCond, OpConditions.CorruptData);
        }
        public void RevalidateFreeSpace()
        {
            bool hasCond = DoValidateFreeSpace(true);
            SetConditions(hasCond, OpConditions.FreeSpace);
        }



        // Summary
        //
        public string Summary
        {
            get
            {
                // The subclass summary is asked for only in the valid state; otherwise a message
                // from the Strings resources is returned.
                if (Valid)
                {
                    return GetSummary();
                }

                return resourceManager.GetString("ERROR_CONDITIONS_EXIST");
            }
        }

        /// <summary>
        /// Empty unless a subclass supplies a warning.
        /// </summary>
        public virtual string FinalWarning
        {
            get
            {
                return string.Empty;
            }
        }


        // Execute
        //
        public void Execute()
        {
            // Throws InvalidOperationException unless validation has left the operation valid.
            // This is the only failure thrown to the caller, since later ones are journaled.
            if (!Valid)
            {
                throw new System.InvalidOperationException("Operation state is not valid.");
            }

            try
            {
                _timer.Reset();
                Journal.Message(string.Format("{0}\n", Summary), JournalLevel.Detail);
                Journal.Message("Executing operation", JournalLevel.Detail);
                Journal.IncrementLevel(JournalLevel.Detail);
                // Runs before DoOperation, so any skip flags a subclass copies to destination
                // nodes are in place before the work starts.
                SyncDestinationSkipFlag();
                DoOperation();
                // A cancel returns without listing skipped files and without raising
                // InvokeComplete.
                if (TerminateOperation()) {
                    Journal.DecrementLevel(JournalLevel.Detail);
                    Journal.Message("", JournalLevel.Detail);
                    Journal.Message("The operation was cancelled.", JournalLevel.Summary);
                    return;
                }
                JournalizeSkippedFiles();
                Journal.DecrementLevel(JournalLevel.Detail);
                Journal.Message("", JournalLevel.Detail);
                Journal.Message("The operation was successfully completed.", JournalLevel.Summary);
                Journal.Message(string.Format("({0})", _timer.Interval), JournalLevel.Verbose);
            }
            catch (System.Exception ex)
            {
                // Failures are journaled rather than rethrown, and InvokeComplete is still raised
                // afterwards.
                Journal.DecrementLevel(JournalLevel.Detail);
                Journal.Message("", JournalLevel.Detail);
                Journal.Message("The operation did not complete.", JournalLevel.Summary);
                Journal.Error(ex.Message);
            }

            OnInvokeComplete();
        }

        /// <summary>
        /// Lists file and data-file nodes whose SKIP flag attribute is true, and writes nothing
        /// when none are skipped.
        /// </summary>
        void JournalizeSkippedFiles()
        {
            IFileSystemNode[] nodes = Files.Match(new FileContextMatch[] { Match.Or(new FileContextMatch[]{Match.DataFileNode, 
                                                                                 Match.FileNode}),
                                                         Match.FlagAttribute("SKIP", true) });

            if (nodes.Length > 0)
            {
                Journal.Message("Skipping:", JournalLevel.Detail);
                Journal.IncrementLevel(JournalLevel.Detail);
                for (int i = 0; i < nodes.Length; i++)
                {
                    Journal.Message(nodes[i].Name.FullName, JournalLevel.Detail);
                }
                Journal.DecrementLevel(JournalLevel.Detail);
            }
        }



        // Scan
        //
        protected virtual void DoScan()
        {
            // Does nothing - override if needed.
        }



        // Hook Methods
        //
        protected abstract string GetSummary();

        /// <summary>
        /// Runs inside Execute's try once Valid has been checked, so any exception it throws is
        /// journaled.
        /// </summary>
        protected abstract void DoOperation();



        // Validation
        //
        protected virtual bool DoValidateInUse(bool revalidate)
        {
            // Both checks run before the results are combined, so destination nodes get their
            // flags even when a source file is in use.
            bool hasCond = DoValidateSourceInUse(revalidate);
            bool hasCond2 = DoValidateDestinationInUse(revalidate);

            return (hasCond || hasCond2);
        }

        /// <summary>
        /// Sets or clears each visited node's InUse flag so the journal and FilesByConditions can
        /// list them. It returns true when any checked node is in use.
        /// </summary>
        protected virtual bool DoValidateSourceInUse(bool revalidate)
        {
            OnProgress("Checking for files in use...", 0, 100, 0);
            int count = 0;
            // A recheck visits only nodes already flagged InUse, so nodes that were free are not
            // tested again. A full check visits every unskipped file and data-file node.
            IFileSystemNode[] nodes =
                revalidate
                    ? Files.Match(new FileContextMatch[] {Match.InUseCondition, Match.NoSkip})
                    : Files.Match(new FileContextMatch[] { Match.Or(new FileContextMatch[] {Match.FileNode,
                                                                                            Match.DataFileNode}),
                                                           Match.NoSkip });
            // Two progress ticks per node, one before and one after the test: with 3 nodes the
            // total is 6 and count runs from 1 to 6. An empty set gives 0 and only the start and
            // finish reports.
            int tot = nodes.Length * 2;
            bool condTot = false;

            foreach (IFileSystemNode node in nodes)
            {
                string desc = string.Format("Ensuring file {0} is not in use\nin folder {1}", node.Name.BasenameExt, node.Name.Path);
                OnProgress(desc, 0, tot, ++count);
                bool cond = ValidateUtils.InUse(node.Name.FullName);
                OnProgress(desc, 0, tot, ++count);
                if (cond)
                {
                    AttributeUtils.SetCondition(node, OpConditions.InUse);
                    condTot = true;
                }
                else
                {
                    AttributeUtils.ClearCondition(node, OpConditions.InUse);
                }
            }
            OnProgress("...finished checking for files in use.", 0, 100, 100);

            return condTot;
        }

        protected virtual bool DoValidateDestinationInUse(bool revalidate)
        {
            // By default no destination checks are performed.
            return false;
        }

        protected virtual bool DoValidateOverwrite(bool revalidate)
        {
            // By default no overwite checks are performed.
            return false;
        }


        protected virtual bool DoValidateCorruptData(bool revalidate)
        {
            // Corruption is not rechecked on revalidation. The condition stays while any data file
            // that is not skipped is still flagged as corrupt.
            if (revalidate)
            {
                return Files.Match(new FileContextMatch[] { Match.DataFileNode,
                                                            Match.CorruptDataCondition,
                                                            Match.NoSkip }).Length > 0;
            }

            // A full check tests every unskipped data file, with two progress ticks per file as in
            // the in-use check.
            OnProgress("Checking data files for corruption...", 0, 100, 0);
            int count = 0;
            IFileSystemNode[] nodes = Files.Match(new FileContextMatch[] { Match.DataFileNode,
                                                                           Match.NoSkip });
            int tot = nodes.Length * 2;
            bool condTot = false;

            foreach (IFileSystemNode node in nodes)
            {
                string desc = string.Format("Validating data file {0}\nin folder {1}", node.Name.BasenameExt, node.Name.Path);
                OnProgress(desc, 0, tot, ++count);
                bool cond = ValidateUtils.IsCorrupt(node.Name.FullName);
                OnProgress(desc, 0, tot, ++count);
                if (cond)
                {
                    AttributeUtils.SetCondition(node, OpConditions.CorruptData);
                    condTot = true;
                }
                else
                {
                    AttributeUtils.ClearCondition(node, OpConditions.CorruptData);
                }
                // Polled after each file. On cancel the result is false, and the files not yet
                // reached keep whatever flags they had.
                if (TerminateOperation())
                {
                    return false;
                }
            }
            OnProgress("...finished checking data files for corruption.", 0, 100, 100);

            return condTot;
        }


        /// <summary>
        /// Required space is the source size minus the space freed by overwritten files, floored at
        /// zero. Source 500, overwrite 200 and free 250 give 300 required and a condition; with
        /// free 300 the sizes are equal and there is none. The base values are all zero, so the
        /// base never reports a condition.
        /// </summary>
        protected virtual bool DoValidateFreeSpace(bool revalidate)
        {
            ulong reqSpace, overSpace, freeSpace;
            GetFreeSpaceValues(out reqSpace, out overSpace, out freeSpace);
            ulong srcOvrSpace = 0;
            if (reqSpace > overSpace)
            {
                srcOvrSpace = reqSpace - overSpace;
            }
            return (srcOvrSpace > freeSpace);
        }



        // Free Space.
        //
        public virtual void GetFreeSpaceValues(out ulong source, out ulong overwrite, out ulong free)
        {
            // The base reports nothing to copy and no free space; subclasses override this with
            // real figures.
            source = 0;
            overwrite = 0;
            free = 0;
        }

        const double OneMB = (double)(1048576);	// 1MB = 2^20 bytes


        /// <summary>
        /// Formats the same required figure that DoValidateFreeSpace uses: whole bytes with group
        /// separators up to 1 MB, otherwise MB with two decimals. 1,048,576 stays 1,048,576 bytes,
        /// while 3,145,728 becomes 3.00 MB. Separators follow the current culture.
        /// </summary>
        public void GetRequiredSpace(out string space, out string units)
        {
            // Determine free space.
            //
            ulong reqSpace;
            ulong overSpace;
            ulong freeSpace;
            GetFreeSpaceValues(out reqSpace, out overSpace, out freeSpace);
            ulong srcOvrSpace = 0;
            if (reqSpace > overSpace)
            {
                srcOvrSpace = reqSpace - overSpace;
            }

            // Determine space string.
            //
            string spaceStr = srcOvrSpace.ToString("N0");
            string unitsStr = "bytes";
            if (srcOvrSpace > OneMB)
            {
                unitsStr = "MB";
                spaceStr = ((double)srcOvrSpace / OneMB).ToString("N2");
            }

            // Set outputs.
            //
            space = spaceStr;
            units = unitsStr;
        }

        /// <summary>
        /// Applies the same formatting to the free-space figure.
        /// </summary>
        public void GetAvailableSpace(out string space, out string units)
        {
            // Determine free space.
            //
            ulong reqSpace;
            ulong overSpace;
            ulong freeSpace;
            GetFreeSpaceValues(out reqSpace, out overSpace, out freeSpace);

            // Determine space string.
            //
            string freeStr = freeSpace.ToString("N0");
            string unitsStr = "bytes";
            if (freeSpace > OneMB)
            {
                unitsStr = "MB";
                freeStr = ((double)freeSpace / OneMB).ToString("N2");
            }

            // Set outputs.
            //
            space = freeStr;
            units = unitsStr;
        }

        /// <summary>
        /// True only when free space strictly exceeds the required amount, so equal figures give
        /// false.
        /// </summary>
        public bool EnoughFreeSpace()
        {
            // Determine required space.
            //
            ulong reqSpace;
            ulong overSpace;
            ulong freeSpace;
            GetFreeSpaceValues(out reqSpace, out overSpace, out freeSpace);
            ulong srcOvrSpace = 0;
            if (reqSpace > overSpace)
            {
                srcOvrSpace = reqSpace - overSpace;
            }

            // Determine evailable space.
            //
            long extraSpace = (long)freeSpace - (long)srcOvrSpace;
            if (extraSpace > 0)
            {
                return true;
            }
            return false;
        }



        // ConditionValidation Event
        //
        public event ConditionValidationHandler ConditionValidation;

        /// <summary>
        /// One args object is reused for every event, so a listener that keeps values must copy
        /// them before returning. Listener exceptions are swallowed, so a listener cannot abort
        /// validation.
        /// </summary>
        protected void OnConditionValidation(OpConditions cond, bool start, bool hasCond)
        {
            if (ConditionValidation != null)
            {
                try
                {
                    _condValid.Update(cond, start, hasCond);
                    ConditionValidation(this, _condValid);
                }
                catch (System.Exception) { }
            }
        }

        // InvokeComplete Event
        //
        public event EventHandler InvokeComplete;

        /// <summary>
        /// Listener exceptions are not caught here, unlike the progress and condition events.
        /// </summary>
        protected void OnInvokeComplete()
        {
            if (null != InvokeComplete)
            {
                InvokeComplete(this, EventArgs.Empty);
            }
        }

        // Progress Event.
        //
        public event ProgressHandler Progress;

        /// <summary>
        /// Maps a helper's progress into a slice of this operation's bar on a 0 to 10000 scale,
        /// where low and high are percentages. For low 0, high 60 and a value of 50 on 0 to 100,
        /// the result is 3000. The args object is updated in place, with prefix added to its
        /// description.
        /// </summary>
        protected void ScaledProgress(ProgressEventArgs args, string prefix, int low, int high)
        {
            low *= 100;
            high *= 100;

            int min = args.MinValue;
            double val = (double)(args.Value - min);
            double dif = (double)(args.MaxValue - min);
            int newVal = (int)((double)(high - low) * val / dif) + low;

            string desc = args.Description;
            if (prefix != null)
            {
                desc = prefix + desc;
            }

            args.Update(desc, 0, 10000, newVal);
            OnProgress(args);
        }

        /// <summary>
        /// Loads the shared args object first and then scales it with no prefix.
        /// </summary>
        protected void ScaledProgress(string desc, int min, int max, int low, int high, int val)
        {
            _progress.Update(desc, min, max, val);
            ScaledProgress(_progress, null, low, high);
        }

        /// <summary>
        /// Reports byte progress in tenths of a percent, so 250 of 1,000 bytes gives 250 out of
        /// 1000. A zero total counts as complete.
        /// </summary>
        protected void OnProgressBytes(string desc, ulong curBytes,ulong totBytes)
        {
            int val = 0;
            if (totBytes > 0)
            {
                val = (int)((1000 * curBytes) / totBytes);
            }
            else
            {
                val = 1000;
            }
            OnProgress(desc, 0, 1000, val);
        }

        /// <summary>
        /// Every plain progress report goes through the one shared args object.
        /// </summary>
        protected void OnProgress(string desc, int min, int max, int val)
        {
            _progress.Update(desc, min, max, val);
            OnProgress(_progress);
        }

        /// <summary>
        /// Listener exceptions are swallowed, so progress reporting never interrupts the work.
        /// </summary>
        protected void OnProgress(ProgressEventArgs args)
        {
            if (Progress != null)
            {
                try
                {
                    Progress(this, args);
                }
                catch (System.Exception) { }
            }
        }


        // Journalize
        //
        protected void WriteDataFilesToJournal(IFileSystemNode[] nodes, JournalLevel level)
        {
            // The foreach casts each element, so every node passed must be a DataFileNode. Each
            // node's contents are written under it, recursing into nested data files at Verbose.
            foreach (DataFileNode node in nodes)
            {
                Journal.Message(node.Name.FullName, level);
                // Indentation is added only for a non-zero level; nested calls always pass
                // Verbose.
                if (level != 0)
                {
                    Journal.IncrementLevel(JournalLevel.Verbose);
                }

                IFileSystemNode[] contained = node.Data.Match(new FileContextMatch[] { Match.FileNode });
                WriteFilesToJournal(contained, JournalLevel.Verbose);

                IFileSystemNode[] dataFiles = node.Data.Match(new FileContextMatch[] { Match.DataFileNode });
                WriteDataFilesToJournal(dataFiles, JournalLevel.Verbose);

                if (level != 0)
                {
                    Journal.DecrementLevel(JournalLevel.Verbose);
                }
            }
        }

        protected void WriteFilesToJournal(IFileSystemNode[] nodes, JournalLevel level)
        {
            // The foreach casts each element, so every node passed must be a FileNode.
            foreach (FileNode node in nodes)
            {
                Journal.Message(node.Name.FullName, level);
            }
        }



        private Journal _journal;
        /// <summary>
        /// Condition bits that are still unresolved; the accessors and SetConditions read and write
        /// them under lock(this).
        /// </summary>
        private OpConditions _conds;
        /// <summary>
        /// NotValidated until a pass completes, then Validated or PartiallyValidated depending on
        /// _conds.
        /// </summary>
        private ValidationState _state;
        private FileSet _files;



        /// <summary>
        /// Shared by every OnProgress and ScaledProgress call.
        /// </summary>
        private ProgressEventArgs _progress;
        private ConditionValidationEventArgs _condValid;

        /// <summary>
        /// Reset at the start of each validation step and of Execute; its Interval is journaled as
        /// that step's duration.
        /// </summary>
        private Sage.Common.QueryPerfTimer _timer;

        private ResourceManager resourceManager;
        ICancelableThread _cancelableThread;    // Optional.
    }
}
