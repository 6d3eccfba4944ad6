namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// The data files of an estimating database folder.
	/// </summary>
	internal class EstimatingDatabaseConnection : EstimatingDataConnection
	{
	}
}
