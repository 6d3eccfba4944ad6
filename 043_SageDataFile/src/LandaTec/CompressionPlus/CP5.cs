using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Text;
using System.Windows.Forms;
using Sage.Data.File;
using static CP5DLL32.Exports;

namespace LandaTec.CompressionPlus {
	/// <summary>
	/// Owns one native session handle created by Et5Init and released by Et5ShutDown; every Zip
	/// opened through it borrows that handle, so close all Zips before disposing this.
	/// </summary>
	public class CP5 : IDisposable {
		//
		// DLL call
		//

#if NATIVE_CP5 // with the native CP5DLL32.DLL; otherwise these calls go to its stand-in, imported above
		#region -- DLL Structure Anomalies --
		[DllImport ("CP5DLL32.DLL")]
		extern static private short Et5Init (ref IntPtr cp, int reserved);
		
		[DllImport ("CP5DLL32.DLL")]
		extern static private void Et5ShutDown (ref IntPtr cp);

		[DllImport ("CP5DLL32.DLL")]
		extern static private void Et5CPrintHook (
			IntPtr cp,
			CP5.CPrint printRoutine,
			int ident1, int ident2);

		[DllImport ("CP5DLL32.DLL")]
		extern static private void Et5SetCPrint (
			IntPtr cp,
			short fDisplay);

		[DllImport ("CP5DLL32.DLL")]
		extern static private void Et5SetParentWindow (
			IntPtr cp,
			uint hwndParent);

		[DllImport ("CP5DLL32.DLL", CharSet = CharSet.Ansi)]
		extern static private short Et5IdentifyFile (
			IntPtr cp,
			[In] String	filename,
			out ushort arcType);

		[DllImport ("CP5DLL32.DLL", CharSet = CharSet.Ansi)]
		extern static private short Et5ZipOpen (
			IntPtr cp,
			[In] string filename,
			ushort openMode, out uint zip);
		
		[DllImport ("CP5DLL32.DLL")]
		extern static private void Et5ZipClose (
			IntPtr cp,
			[In, MarshalAs(UnmanagedType.U4)] ref uint zip);
		
		[DllImport ("CP5DLL32.DLL")]
		extern static private short Et5Identify (
			IntPtr cp,
			uint zip,
			out ushort arcType, out ushort arcSupport);
		
		[DllImport ("CP5DLL32.DLL", CharSet = CharSet.Ansi)]
		extern static private short Et5ZipFindFirst (
			IntPtr cp,
			uint zip,
			ref CP5.CENTRALDIRREC cdr,
			[In, Out] StringBuilder filename,
			[In, Out] Byte[] extraField,
			ushort extraFieldLen,
			[In, Out] StringBuilder  comment,
			ushort commentLen);

		[DllImport ("CP5DLL32.DLL", CharSet = CharSet.Ansi)]
		extern static private short Et5ZipFindNext (
			IntPtr cp,
			uint zip,
			ref CP5.CENTRALDIRREC cdr,
			[In, Out] StringBuilder filename,
			[In, Out] Byte[] extraField,
			ushort extraFieldLen,
			[In, Out] StringBuilder  comment,
			ushort commentLen);
		
		[DllImport ("CP5DLL32.DLL", CharSet = CharSet.Ansi)]
		extern static private short Et5ZipComment (
			IntPtr cp,
			uint zip,
			[In, Out] StringBuilder comment,
			ushort commentLen);
		
		[DllImport ("CP5DLL32.DLL", CharSet = CharSet.Ansi)]
		extern static private short Et5ZipNewComment (
			IntPtr cp,
			uint zip,
			[In] string comment);
		
		[DllImport ("CP5DLL32.DLL", CharSet = CharSet.Ansi)]
		extern static private short Et5Zip (
			IntPtr cp,
			[In, Out, MarshalAs(UnmanagedType.U4)] ref uint zip,
			[In] string includeSpec,
			[In] string excludeSpec,
			[In] string switches);

		[DllImport ("CP5DLL32.DLL", CharSet = CharSet.Ansi)]
		extern static private short Et5UnZip (
			IntPtr cp,
			[In, Out, MarshalAs(UnmanagedType.U4)] ref uint zip,
			[In] string destination,
			[In] string includeSpec,
			[In] string excludeSpec,
			[In] string switches);
		#endregion
#endif

		//
		// Nexted Classes, Structures, Enums & Delegates
		//

		public class Zip : IDisposable, IEnumerable {
			private CP5 _cp;
			private string _filename;
			private uint _zip;
			private ArrayList _entries;
			private bool _stale;
			private ProgressEventArgs _progress;

			public Zip (CP5 cp, string filename)
				: this(cp, filename, OpenMode.OpenReadOnly) {
			}

			public Zip (CP5 cp, string filename, OpenMode mode) {
				_cp = cp;
				_filename = filename;

				HandleRef cpInfo = new HandleRef (_cp, _cp.Info);
				Errors e = (Errors)Et5ZipOpen (
					(IntPtr)cpInfo,
					_filename, (ushort)mode, out _zip);
				// Throws before the archive is registered, so a failed open leaves nothing in the
				// lookup table.
				ThrowIfError ("Zip", e);

				// Registration must precede any native call that reports progress, because
				// callbacks find this Zip by archive file name. Opening the same name twice throws
				// from Hashtable.Add.
				bool added = false;
				try {
					_cp.AddZip (_filename, this);
					added = true;
					_entries = new ArrayList ();
					_stale = true;

					// A newly created archive has no central directory to read yet; its entry list
					// stays stale and is read on first enumeration.
					if (mode != OpenMode.OpenCreate) {
						ReadEntries ();
					}
				} catch {
					if (added) {
						_cp.RemoveZip (_filename);
					}
					Et5ZipClose ((IntPtr)cpInfo, ref _zip);
					throw;
				}
			
				_progress = new ProgressEventArgs ();
			}

			private void ReadEntries ()  {
				_entries.Clear ();
				CENTRALDIRREC cdr = new CENTRALDIRREC ();
				StringBuilder filename = new StringBuilder (260);
				// The extra field is not kept per entry; the buffer holds the full 65535 bytes
				// declared beside it.
				Byte[] extra = new Byte[65535];
				StringBuilder comment = new StringBuilder (1024);

				HandleRef cpInfo = new HandleRef (_cp, _cp.Info);
				Errors e = (Errors)Et5ZipFindFirst (
					(IntPtr)cpInfo,
					_zip, ref cdr, filename, extra, 65535,
					comment, (ushort)comment.Capacity);
				// Entries are collected until FindNext stops returning NoProblem; the same buffers
				// are reused for every entry.
				while (e == Errors.NoProblem) {
					_entries.Add (
						new ZipEntry (
							filename.ToString (),
							comment.ToString (), cdr));

					e = (Errors)Et5ZipFindNext (
						(IntPtr)cpInfo,
						_zip, ref cdr, filename, extra, 65535,
						comment, (ushort)comment.Capacity);
				}

				// NoFilesFound is the normal end of the listing, and an empty archive ends this
				// way right away; any other code stops the read and throws.
				if (e != Errors.NoFilesFound) {
					ThrowIfError ("Zip.ReadEntries", e);
				}
			
				_stale = false;
			}

			/// <summary>
			/// Errors and queries are always handed back to the library for its own default
			/// handling.
			/// </summary>
			internal short OnError (CPRINTDATA data) {
				return ETCP_YOU_DO_IT;
			}

			internal short OnQuery (CPRINTDATA data) {
				return ETCP_YOU_DO_IT;
			}

			/// <summary>
			/// Zip reports progress over the whole archive, while unzip reports progress within the
			/// current file; any other operation is left to the library.
			/// </summary>
			internal short OnStatus (CPRINTDATA data) {
				switch (data.cpdOperation) {
					case ETCP_OPERATION_ZIP:
						_progress.Update (
							data.cpdFileName,
							0, data.cpdArcTotalBytes, data.cpdArcCurrentByte);
						OnProgress ();
						return ETCP_I_DID_IT;

					case ETCP_OPERATION_UNZIP:
						_progress.Update (
							data.cpdFileName,
							0, data.cpdTotalSize, data.cpdCurrentByte);
						OnProgress ();
						return ETCP_I_DID_IT;
				}

				return ETCP_YOU_DO_IT;
			}

			public void Dispose () {
				Close ();
			}
		
			public IEnumerator GetEnumerator () {
				if (_stale) {
					ReadEntries ();
				}

				return _entries.GetEnumerator ();
			}

			/// <summary>
			/// After Close the CP reference is null, so any further call on this Zip throws
			/// NullReferenceException, Close and Dispose included.
			/// </summary>
			public void Close () {
				_cp.RemoveZip (_filename);

				HandleRef cpInfo = new HandleRef (_cp, _cp.Info);
				Et5ZipClose ((IntPtr)cpInfo, ref _zip);
				_cp = null;

				_entries.Clear ();
			}
						
			public ArchiveType Identify () {
				ArchiveSupport support;
				return Identify (out support);
			}
			
			public ArchiveType Identify (out ArchiveSupport support) {
				ushort type, support2;
				HandleRef cpInfo = new HandleRef (_cp, _cp.Info);
				Errors e = (Errors)Et5Identify (
					(IntPtr)cpInfo,
					_zip, out type, out support2);
				ThrowIfError ("Zip.Identify", e);
				
				support = (ArchiveSupport)support2;
				
				return (ArchiveType)type;
			}

			/// <summary>
			/// Any failure to identify counts as a mismatch rather than being thrown.
			/// </summary>
			public bool IsType (ArchiveType expectedType) {
				try	{
					ArchiveSupport support;
					ArchiveType foundType = Identify (out support); 
					return (foundType == expectedType);
				} catch (Exception) {
					return false;
				}
			}

			public bool IsSupported (ArchiveSupport expectedSupport) {
				try	{
					ArchiveSupport foundSupport;
					ArchiveType type = Identify (out foundSupport); 
					// Every requested flag must be present; for example, asking for
					// ArchiveCanWrite fails if even CanUpdateFileComment is missing.
					return ((foundSupport & expectedSupport) == expectedSupport);
				} catch (Exception) {
					return false;
				}
			}

			public string Comment {
				get {
					// 65535 is the largest length a ushort can carry, so the capacity cast below
					// does not truncate.
					StringBuilder sb = new StringBuilder (65535);
					HandleRef cpInfo = new HandleRef (_cp, _cp.Info);
					Errors e = (Errors)Et5ZipComment (
						(IntPtr)cpInfo,
						_zip, sb, (ushort)sb.Capacity);
					ThrowIfError ("get Zip.Comment", e);
					return sb.ToString ();
				}

				set {
					HandleRef cpInfo = new HandleRef (_cp, _cp.Info);
					Errors e = (Errors)Et5ZipNewComment (
						(IntPtr)cpInfo,
						_zip, value);
					ThrowIfError ("set Zip.Comment", e);
				}
			}

			/// <summary>
			/// Each spec is quoted and followed by a space, so names with spaces stay whole; for
			/// example {"a b", "c"} becomes "a b" "c" with a trailing space. Null gives an empty
			/// string.
			/// </summary>
			private string ConvertSpec (string[] specs) {
				if (specs == null) {
					return string.Empty;
				}

				StringBuilder sb = new StringBuilder ();
				foreach (string s in specs) {
					sb.AppendFormat (@"""{0}"" ", s);
				}

				return sb.ToString ();
			}

			public void Add (string[] includeSpecs, string[] excludeSpecs, string switches) {
				Add (ConvertSpec (includeSpecs), ConvertSpec (excludeSpecs), switches);
			}

			public void Add (string includeSpec, string excludeSpec, string switches) {
				HandleRef cpInfo = new HandleRef (_cp, _cp.Info);
				Errors e = (Errors)Et5Zip (
					(IntPtr)cpInfo,
					ref _zip,
					includeSpec, excludeSpec, switches);
				// ThrowIfError lets NothingToDo through, yet only NoProblem marks the listing
				// stale.
				ThrowIfError ("Zip.Add", e);
		
				// Only a successful add changes the contents, so only then is the cached entry
				// list invalidated.
				if (e == Errors.NoProblem) {
					_stale = true;
				}
			}

			public void Extract (string destination, string[] includeSpecs, string[] excludeSpecs, string switches) {
				Extract (destination, ConvertSpec (includeSpecs), ConvertSpec (excludeSpecs), switches);
			}

			public void Extract (string destination, string includeSpec, string excludeSpec, string switches) {
				HandleRef cpInfo = new HandleRef (_cp, _cp.Info);
				Errors e = (Errors)Et5UnZip (
					(IntPtr)cpInfo,
					ref _zip, destination,
					includeSpec, excludeSpec, switches);
				// Extraction does not change the archive, so the cached entries stay valid.
				ThrowIfError ("Zip.Extract", e);
			}

			public event ProgressHandler Progress;
	
			private void OnProgress () {
				if (Progress != null) {
					Progress (this, _progress);
				}
			}
		}

		public class ZipEntry {
			public string Name;
			public string Comment;
			public ulong Size;
			public ulong CompressedSize;
			public CENTRALDIRREC Record;

			internal ZipEntry (string filename, string comment, CENTRALDIRREC cdr) {
				Name = filename;
				Comment = comment;
				Size = (ulong)cdr.cdrUncompSize;
				// The native sizes are signed 32-bit values; a negative value widens to a very
				// large ulong.
				CompressedSize = (ulong)cdr.cdrCompSize;
				Record = cdr;
			}
		}

		/// <summary>
		/// Pack = 1 matches the native record layout with no padding between fields, so changing
		/// the field order or types corrupts every field after the change.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack = 1)]
		public struct CENTRALDIRREC {
			public UInt32 cdrSignature;
			public UInt16 cdrCreationOS;
			public UInt16 cdrExtractVer;
			public UInt16 cdrGenPurFlag;
			public Int16 cdrMethod;
			public UInt16 cdrFTime;
			public UInt16 cdrFDate;
			public Int32 cdrCRC32;
			public Int32 cdrCompSize;
			public Int32 cdrUncompSize;
			public UInt16 cdrFileNameLen;
			public UInt16 cdrExtraFieldLen;
			public UInt16 cdrCommentLen;
			public UInt16 cdrDiskNumStart;
			public UInt16 cdrIntFileAttr;
			public UInt32 cdrExtFileAttr;
			public Int32 cdrLocalHeader;
		}		
		
		[StructLayout(LayoutKind.Sequential, Pack = 1)]
		public struct CPRINTDATA {
			/// <summary>
			/// Each string is a fixed 256-character inline buffer, so every offset after it depends
			/// on that size.
			/// </summary>
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst=256)]
			public string cpdZipFileName;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst=256)]
			public string cpdFileName;
			public Int32 cpdTotalSize;
			public Int32 cpdCurrentByte;
			public Int32 cpdCompSize;
			public Int32 cpdPassSize;
			public Int32 cpdArcCurrentByte;
			public Int32 cpdArcTotalBytes;
			public Int32 cpdIdentifier1;
			public Int32 cpdIdentifier2;
			public Int16 cpdOperation;
			public Int16 cpdMethod;
			public Int16 cpdPass;
			public Int16 cpdMessageType;
			public Int16 cpdMessageCode;
			public Int16 cpdDiskNumber;
			public UInt16 cpdFDate;
			public UInt16 cpdFTime;
 		}

		//
		// Constants
		//
		public const ArchiveSupport ArchiveCanWrite =
			ArchiveSupport.CanCreateZip |
			ArchiveSupport.CanUpdateZip |
			ArchiveSupport.CanCreatePassword |
			ArchiveSupport.CanUpdatePassword |
			ArchiveSupport.CanCreateZipComment |
			ArchiveSupport.CanUpdateZipComment |
			ArchiveSupport.CanCreateFileComment |
			ArchiveSupport.CanUpdateFileComment;
			
		//
		// Constants
		//
		private const short ETCP_OK = 1;
		private const short ETCP_CANCEL = 2;
		private const short ETCP_YES = 6;
		private const short ETCP_NO = 7;
		private const short ETCP_ALL = 106;

		/// <summary>
		/// The callback returns this value to leave handling to the library, and ETCP_I_DID_IT to
		/// say the event was handled here.
		/// </summary>
		private const short ETCP_YOU_DO_IT = -10000;
		private const short ETCP_I_DID_IT = 0;

		private const short ETCP_MESSAGETYPE_ERROR = 0;
		private const short ETCP_MESSAGETYPE_QUERY = 1;
		private const short ETCP_MESSAGETYPE_STATUS = 2;

		private const short ETCP_OPERATION_ZIP = 0;
		private const short ETCP_OPERATION_UNZIP = 1;
		private const short ETCP_OPERATION_DELETE = 2;
		private const short ETCP_OPERATION_TEST = 3;
		private const short ETCP_OPERATION_INDEX = 4;
		private const short ETCP_OPERATION_UUDECODE = 5;
		private const short ETCP_OPERATION_NOTUNZIP = 6;
		private const short ETCP_OPERATION_EXAMINE = 7;
		private const short ETCP_OPERATION_IDENTIFY = 8;

		private const short ETCP_QUERY_INSERT_DISK = 1;
		private const short ETCP_QUERY_OVERWRITE = 2;
		private const short ETCP_QUERY_INSERT_LAST = 3;


		private IntPtr _cp;
		private CPrint _cprint;
		private Hashtable _zips;

		public CP5 () {
			Errors e = (Errors)Et5Init (ref _cp, 0);
			ThrowIfError ("CP5", e);

			// The delegate is stored in a field so the garbage collector cannot reclaim it while
			// native code still holds the callback pointer.
			_cprint = new CPrint (EventMapper);
			Et5CPrintHook (_cp, _cprint, 0, 0);
			Et5SetCPrint (_cp, ETCP_OK);
			// Keys are matched without regard to case, because callback file names may differ in
			// case from the names used at open.
			_zips = new Hashtable (
				new CaseInsensitiveHashCodeProvider (),
				new CaseInsensitiveComparer ());
		}

		public void Dispose () {
			Et5ShutDown (ref _cp);
		}

		public Zip ZipOpen (string filename) {
			return new Zip (this, filename);
		}

		public Zip ZipOpen (string filename, OpenMode mode) {
			return new Zip (this, filename, mode);
		}

		internal IntPtr Info {
			get { return _cp; }
		}

		internal void AddZip (string filename, Zip zip) {
			_zips.Add (filename, zip);
		}
		
		internal void RemoveZip (string filename) {
			_zips.Remove (filename);
		}

		/// <summary>
		/// The native callback is routed by archive file name; an unknown archive or message type
		/// is handed back to the library.
		/// </summary>
		private short EventMapper (ref CPRINTDATA data) {
			Zip zip = _zips[data.cpdZipFileName] as Zip;
			if (zip != null) {
				switch (data.cpdMessageType) {
					case ETCP_MESSAGETYPE_ERROR:
						return zip.OnError (data);
				
					case ETCP_MESSAGETYPE_QUERY:
						return zip.OnQuery (data);
				
					case ETCP_MESSAGETYPE_STATUS:
						return zip.OnStatus (data);
				}
			}

			return ETCP_YOU_DO_IT;
		}

		/// <summary>
		/// NothingToDo counts as success here, so callers never see it as an exception.
		/// </summary>
		private static void ThrowIfError (string function, Errors error) {
			if (error != Errors.NothingToDo &&
				error != Errors.NoProblem) {
				throw new System.ApplicationException (
					string.Format ("CP5 error {0} for {1}", error.ToString (), function));
			}
		}

		#region -- CP5 Enums --
		public enum ArchiveType : int {
			ArchiveUnknown		= 0x0000,
			ArchiveZip			= 0x0001,
			ArchiveETMV			= 0x0002,
			ArchivePKMV			= 0x0003,
			ArchiveIMMV			= 0x0004,
			ArchiveLZH			= 0x0005,
			ArchiveARJ			= 0x0006,
			ArchiveZOO			= 0x0007,
			ArchiveARC			= 0x0008,
			ArchiveTAR			= 0x000B,
			ArchiveGZ			= 0x000C,
			ArchiveZipExe		= 0x000D,
			ArchiveCAB			= 0x000E,
			ArchiveZ			= 0x000F,
			ArchiveLBR			= 0x0010,
			ArchiveDWC			= 0x0011,
			ArchiveQ			= 0x0012
		}

		[Flags]		
		public enum ArchiveSupport {
			CanCreateZip		= 0x00000001,
			CanUpdateZip		= 0x00000002,
			CanUnzip			= 0x00000004,
			CanCreatePassword	= 0x00000008,
			CanUpdatePassword	= 0x0000010,
			CanUnzipPassword	= 0x0000020,
			CanTestZip			= 0x0000040,
			CanTestFile			= 0x0000080,
			CanCreateZipComment	= 0x0000100,
			CanUpdateZipComment	= 0x0000200,
			CanCreateFileComment= 0x0000400,
			CanUpdateFileComment= 0x0000800,
			CanFixZip			= 0x0001000,
			CanGetDir			= 0x0002000
		}

		public enum Errors : int {
			NotEnoughMemory    = 108,
			InvalidHandle      = 106,
			AccessDenied       = 105,
			PathNotFound       = 103,
			FileNotFound       = 102,
			NoProblem          = 0,
			UnknownArchiveType = -1,
			InvalidArchiveDir  = -2,
			UnknownMethod      = -3,
			UserCancel         = -4,
			NoFilesFound       = -7,
			Incomplete         = -8,
			InvalidSwitch      = -9,
			DiskFull           = -10,
			ReadPastEnd        = -11,
			InvalidOffset      = -12,
			Overflow           = -18,
			NothingToDo        = -19,
			SwitchConflict     = -20,
			TooManyFiles       = -21,
			InvalidDate        = -22,
			BadFileMode        = -23,
			BadPassword        = -24,
			BadCRC             = -25,
			NotWithMV          = -26,
			CantContinue       = -27,
			NotRemovable       = -28,
			NeedNewerVersion   = -29,
			NotUUE             = -30,
			SkipZipping        = -31
		}

		/// <summary>
		/// Only the first value is explicit; the rest follow it as 0x0101, 0x0102 and 0x0103.
		/// </summary>
		public enum OpenMode {
			OpenAny		= 0x0100,
			OpenReadOnly,
			OpenReadWrite,
			OpenCreate
		}		
		#endregion

		#region -- CP5 Delegates --
		/// <summary>
		/// The data is passed by reference to match the native pointer argument.
		/// </summary>
		private delegate short CPrint (ref CPRINTDATA data);
		#endregion
	}
}
