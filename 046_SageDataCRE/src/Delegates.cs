/*
 * Signature for metadata refresh notifications; only the originating sender is passed.
 */
namespace Sage.Data.CRE
{
	public delegate void RefreshMetaDataHandler(object sender);
}
