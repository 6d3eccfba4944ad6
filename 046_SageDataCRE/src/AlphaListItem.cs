/*
 * Holds one pick-list entry copied from a data row's Id, Abbreviation and Description columns;
 * DataField's indexer builds one per successful lookup.
 */
using System;

namespace Sage.Data.CRE
{
	public class AlphaListItem : MarshalByRefObject
	{
		/// <summary>
		/// Values are copied once; a missing column throws, and a DBNull Description becomes an
		/// empty string.
		/// </summary>
		public AlphaListItem( System.Data.DataRow row )
		{
			_id = System.Convert.ToInt32( row[ "Id" ] );
			_abbreviation = row[ "Abbreviation" ].ToString();
			_description = row[ "Description" ].ToString();
		}
		
		protected string _abbreviation;
		public string Abbreviation
		{
			get
			{ return _abbreviation; }
			set
			{ _abbreviation = value; }
		}

		protected string _description;
		public string Description
		{
			get
			{ return _description; }
			set
			{ _description = value; }
		}

		protected int _id;
		public int Id
		{
			get
			{ return _id; }
			set
			{ _id = value; }
		}
	}
}
