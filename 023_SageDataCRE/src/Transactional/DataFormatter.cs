namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Implements functions from the Btrieve MKDE (MicroKernel Database Engine) Compatibility Toolkit
	/// that help with field string formatting and unformatting.
	/// </summary>
	public class DataFormatter : IDataFormat
	{
		IVirtualDataFolder _folder = null;
		/// <summary>
		/// One shared DataFormat instance; every call passes the folder, whose data dictionary
		/// drives the formatting.
		/// </summary>
		DataFormat _internalFormatter = new DataFormat();

		/// <summary>
		/// Given a virtual data folder with its data dictionary, constructs a new DataFormatter.
		/// </summary>
		public DataFormatter(IVirtualDataFolder DataFolder)
		{
			_folder = DataFolder;
		}

		/// <summary>
		/// Formats a field when given the field's code number, section numbers, and data.
		/// </summary>
		public string FormatField(int fieldcode, int sectionnumber, string data)
		{
			return _internalFormatter.FormatField(_folder, fieldcode, sectionnumber, data);
		}

		/// <summary>
		/// Unformats a field when given the field's code number, section numbers, and data.
		/// Only numeric data types are allowed.
		/// </summary>
		public string UnformatField(int fieldcode, int sectionnumber, string data)
		{
			// This local instance is never used; the call goes through the shared formatter.
			DataFormat df = new DataFormat();
			return _internalFormatter.UnformatField(_folder, fieldcode, sectionnumber, data);
		}

		/// <summary>
		/// Returns the value of the compound field for a specific section.
		/// </summary>
		public string GetSection(int fieldcode, int sectionnumber, int section, string data)
		{
			return _internalFormatter.GetSection(_folder, fieldcode, sectionnumber, section, data);
		}

		/// <summary>
		/// returns the number of section in a compound field
		/// </summary>
		public short GetNumSections(int fieldcode)
		{
			return _internalFormatter.GetNumSections(_folder, fieldcode);
		}
	}
}
