using System;
using System.Collections;
using System.Text.RegularExpressions;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Judges a record against a list of ValueFilters: filters joined by AND make a group, and the
	/// groups are ORed. LIKE takes % and _ as wildcards.
	/// </summary>
	public class FilterManager
	{
		private ArrayList m_filters;
		private bool m_pushedDown;

		public void SetFilter(ArrayList filters, bool pushedDown)
		{
			m_filters = filters;
			m_pushedDown = pushedDown;
		}

		/// <summary>
		/// True when the record layer must judge records itself, i.e. a filter is set and was not
		/// pushed down to the engine.
		/// </summary>
		public bool InUse()
		{
			return m_filters != null && m_filters.Count > 0 && !m_pushedDown;
		}

		public bool EvaluateRecord(BaseRecord record)
		{
			if (m_filters == null || m_filters.Count == 0)
				return true;
			bool passed = false, group = true;
			for (int i = 0; i < m_filters.Count; i++)
			{
				ValueFilter vf = (ValueFilter)m_filters[i];
				group &= Evaluate(vf, record);
				if (vf.Connector != FilterConnector.AND || i == m_filters.Count - 1)
				{
					passed |= group;
					group = true;
				}
			}
			return passed;
		}

		private static bool Evaluate(ValueFilter vf, BaseRecord record)
		{
			object field = record.GetField(vf.FieldNumber);
			object value = vf.ValueIsFieldNumber ? record.GetField(Convert.ToInt32(vf.Value)) : vf.Value;
			if (vf.Operator == FilterCompareOperator.LIKE || vf.Operator == FilterCompareOperator.NOTLIKE)
			{
				string pattern = "^" + Regex.Escape(Convert.ToString(value)).Replace("%", ".*").Replace("_", ".") + "$";
				bool like = Regex.IsMatch(Convert.ToString(field), pattern, vf.CaseInsensitive ? RegexOptions.IgnoreCase : RegexOptions.None);
				return like == (vf.Operator == FilterCompareOperator.LIKE);
			}
			int c = field is string ? String.Compare((string)field, Convert.ToString(value), vf.CaseInsensitive)
				: Comparer.Default.Compare(field, Convert.ChangeType(value, field.GetType()));
			switch (vf.Operator)
			{
				case FilterCompareOperator.EQ: return c == 0;
				case FilterCompareOperator.NE: return c != 0;
				case FilterCompareOperator.GT: return c > 0;
				case FilterCompareOperator.GE: return c >= 0;
				case FilterCompareOperator.LT: return c < 0;
				default: return c <= 0;
			}
		}
	}
}
