/*
 * Tests the stable merge sort behind SortableDataView, including per-column comparers, re-sorting
 * when rows are added, and a failed sort that leaves the view unsorted. It then checks
 * TransactionController's begin, commit, veto and abort sequence and the events it raises.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using NUnit.Framework;
using Sage.AOF;

namespace Sage.AOF.Tests
{
	[TestFixture]
	public class SortAndTransactionTests
	{
		/// <summary>
		/// Orders strings by length only, so strings of equal length compare equal and show whether
		/// ties keep their order.
		/// </summary>
		private class ByLength : IComparer
		{
			public int Compare(object x, object y) { return ((string)x).Length.CompareTo(((string)y).Length); }
		}

		/// <summary>
		/// Reads the name column of each row in the view's current order and joins the values with
		/// commas.
		/// </summary>
		private static string Names(SortableDataView view)
		{
			ArrayList names = new ArrayList();
			foreach (DataRowView row in view)
			{
				names.Add(row["name"]);
			}
			return string.Join(",", (string[])names.ToArray(typeof(string)));
		}

		[Test]
		public void SortableDataViewSortsByColumnWithPerColumnComparers()
		{
			DataTable table = new DataTable();
			table.Columns.Add("name", typeof(string));
			foreach (string name in new string[] { "pear", "fig", "banana", "kiwi" })
			{
				table.Rows.Add(name);
			}
			SortableDataView view = new SortableDataView(table.DefaultView);

			view.Sort("name", ListSortDirection.Ascending);
			Assert.AreEqual("banana,fig,kiwi,pear", Names(view));

			// Equal keys keep their order (the merge sort is stable), also when reversed.
			view.SetComparer("name", new ByLength());
			// The lengths are banana 6, pear 4, kiwi 4 and fig 3. The pear/kiwi tie follows the
			// table's row order, not the previous ascending result in which kiwi came first.
			view.Sort("name", ListSortDirection.Descending);
			Assert.AreEqual("banana,pear,kiwi,fig", Names(view));

			table.Rows.Add("apple");
			// The view re-sorts on the new row: apple has length 5, so it lands between banana and
			// pear.
			Assert.AreEqual("banana,apple,pear,kiwi,fig", Names(view));
		}

		[Test]
		public void SortableDataViewThatCannotSortStaysUnsorted()
		{
			DataTable table = new DataTable();
			table.Columns.Add("name", typeof(string));
			table.Rows.Add("pear");
			table.Rows.Add("fig");
			SortableDataView view = new SortableDataView(table.DefaultView);
			// qty is added after the view was created, and the test expects sorting on it to
			// throw.
			table.Columns.Add("qty", typeof(int));

			Assert.Throws<Exception>(delegate { view.Sort("qty", ListSortDirection.Ascending); });
			// The failed sort leaves the view unsorted with its rows in table order, and index
			// access matches enumeration.
			Assert.IsFalse(view.IsSorted);
			Assert.AreEqual("pear,fig", Names(view));
			Assert.AreEqual("fig", ((DataRowView)view[1])["name"]);
		}

		[Test]
		public void MergeSortIsStable()
		{
			ArrayList list = new ArrayList();
			list.Add(new DictionaryEntry(2, "a"));
			list.Add(new DictionaryEntry(1, "b"));
			list.Add(new DictionaryEntry(2, "c"));
			list.Add(new DictionaryEntry(1, "d"));

			// Entries are ordered by key with ties in input order: keys 1, 1, 2, 2 give b, d, a,
			// c.
			new MergeSort().DoSort(list, false, Comparer.Default);

			string order = "";
			foreach (DictionaryEntry entry in list)
			{
				order += entry.Value;
			}
			Assert.AreEqual("bdac", order);
		}

		[Test]
		public void TransactionControllerBeginsCommitsAbortsAndLetsListenersVeto()
		{
			TransactionController controller = new TransactionController();
			ArrayList events = new ArrayList();
			bool veto = true;
			controller.TransactionStarted += delegate { events.Add("started"); };
			// The handler reads veto when the event fires, so changing veto later changes the
			// outcome of the next commit.
			controller.CanCommit += delegate(object s, CancelEventArgs e) { e.Cancel = veto; };
			controller.TransactionCommitted += delegate { events.Add("committed"); };
			controller.TransactionAborted += delegate { events.Add("aborted"); };

			controller.BeginTransaction();
			// A second begin while a transaction is open throws.
			Assert.Throws<InvalidOperationException>(delegate { controller.BeginTransaction(); });
			Assert.AreEqual("The transaction cannot be committed: a listener refused the commit.",
				Assert.Throws<InvalidOperationException>(delegate { controller.CommitTransaction(); }).Message);
			// The refused commit raised no committed event and left the transaction open, which
			// this abort ends.
			controller.AbortTransaction();
			controller.BeginTransaction();
			veto = false;
			controller.CommitTransaction();

			Assert.AreEqual(new object[] { "started", "aborted", "started", "committed" }, events.ToArray());
			// With no transaction open, aborting throws.
			Assert.Throws<InvalidOperationException>(delegate { controller.AbortTransaction(); });
		}
	}
}
