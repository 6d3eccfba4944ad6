// Stand-in for tsio_is_file_corrupt of tsdb.dll, the product's native data-file library, which is
// not in the tree. Kept minimal and plain, with no knowledge of the record format: a data file
// that can be opened and read to its end is valid (0); one that exists but cannot be is corrupt
// (14); a missing one gets a code of its own (-1), which ValidateUtils takes as not corrupt.
// Sage.Data.File's ValidateUtils reaches it through "using static tsdb.Exports" in place of its
// DllImport.
using System;
using System.IO;

namespace tsdb
{
    public static class Exports
    {
        private const short IO_VALID = 0;
        private const short CORRUPT_DATA = 14;
        private const short NOT_FOUND = -1;

        public static short tsio_is_file_corrupt(string filename)
        {
            if (!System.IO.File.Exists(filename))
            {
                return NOT_FOUND;
            }
            try
            {
                using (FileStream fs = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    byte[] buffer = new byte[65536];
                    while (fs.Read(buffer, 0, buffer.Length) > 0)
                    {
                    }
                }
                return IO_VALID;
            }
            catch (Exception)
            {
                return CORRUPT_DATA;
            }
        }
    }
}
