// Stand-in for CP5DLL32.DLL, the native Win32 LandaTec Compression Plus 5 library: the Et5* entry
// points that LandaTec.CompressionPlus.CP5 (043) calls, reading and writing zip archives through
// SharpZipLib. CP5.cs reaches them through "using static CP5DLL32.Exports" in place of its
// DllImports. Return codes are CP5.Errors values. Switch strings are taken but not read: Et5Zip
// always stores each file under the relative name it was given, Et5UnZip always restores entries
// under those names below the destination, making folders and overwriting files.
using System;
using System.Collections;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using ICSharpCode.SharpZipLib.Zip;

namespace CP5DLL32
{
    public static class Exports
    {
        private const short NoProblem = 0, FileNotFound = 102, InvalidHandle = 106,
            UnknownArchiveType = -1, NoFilesFound = -7, NothingToDo = -19, BadFileMode = -23;
        private const ushort OpenReadOnly = 0x0101, OpenCreate = 0x0103;
        private const ushort ArchiveZip = 0x0001;
        private const ushort CanCreateZip = 0x0001, CanUpdateZip = 0x0002, CanUnzip = 0x0004,
            CanCreateZipComment = 0x0100, CanUpdateZipComment = 0x0200, CanGetDir = 0x2000;
        private const short OperationZip = 0, OperationUnzip = 1, MessageTypeStatus = 2;

        private class Session
        {
            public Delegate Print;
            public int Ident1, Ident2;
            public bool Display;
        }

        private class Archive
        {
            public Session Session;
            public string FileName;
            public bool Writable;
            public ArrayList Entries;
            public int Next;
        }

        private static Hashtable _archives = new Hashtable();
        private static uint _lastZip;

        public static short Et5Init(ref IntPtr cp, int reserved)
        {
            cp = GCHandle.ToIntPtr(GCHandle.Alloc(new Session()));
            return NoProblem;
        }

        public static void Et5ShutDown(ref IntPtr cp)
        {
            if (cp != IntPtr.Zero)
            {
                GCHandle.FromIntPtr(cp).Free();
                cp = IntPtr.Zero;
            }
        }

        /// <summary>The print routine gets a CPRINTDATA by reference; its type is read off the delegate.</summary>
        public static void Et5CPrintHook(IntPtr cp, Delegate printRoutine, int ident1, int ident2)
        {
            Session s = SessionOf(cp);
            s.Print = printRoutine;
            s.Ident1 = ident1;
            s.Ident2 = ident2;
        }

        public static void Et5SetCPrint(IntPtr cp, short fDisplay)
        {
            SessionOf(cp).Display = (fDisplay != 0);
        }

        public static short Et5ZipOpen(IntPtr cp, string filename, ushort openMode, out uint zip)
        {
            zip = 0;
            if (openMode == OpenCreate)
            {
                // An empty zip is its end-of-central-directory record alone.
                System.IO.File.WriteAllBytes(filename, new byte[] { 0x50, 0x4b, 0x05, 0x06, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0 });
            }
            else if (!System.IO.File.Exists(filename))
            {
                return FileNotFound;
            }
            else if (!IsZip(filename))
            {
                return UnknownArchiveType;
            }

            Archive a = new Archive();
            a.Session = SessionOf(cp);
            a.FileName = filename;
            a.Writable = (openMode != OpenReadOnly);
            lock (_archives)
            {
                zip = ++_lastZip;
                _archives[zip] = a;
            }
            return NoProblem;
        }

        public static void Et5ZipClose(IntPtr cp, ref uint zip)
        {
            lock (_archives)
            {
                _archives.Remove(zip);
            }
            zip = 0;
        }

        public static short Et5Identify(IntPtr cp, uint zip, out ushort arcType, out ushort arcSupport)
        {
            arcType = 0;
            arcSupport = 0;
            Archive a = ArchiveOf(zip);
            if (a == null)
            {
                return InvalidHandle;
            }
            if (!IsZip(a.FileName))
            {
                return UnknownArchiveType;
            }

            arcType = ArchiveZip;
            arcSupport = (ushort)(CanUnzip | CanGetDir);
            if (a.Writable)
            {
                arcSupport |= (ushort)(CanCreateZip | CanUpdateZip | CanCreateZipComment | CanUpdateZipComment);
            }
            return NoProblem;
        }

        /// <summary>Lists the archive as it is now; cdr gets each entry's central directory record.</summary>
        public static short Et5ZipFindFirst<T>(IntPtr cp, uint zip, ref T cdr, StringBuilder filename,
            byte[] extraField, ushort extraFieldLen, StringBuilder comment, ushort commentLen) where T : struct
        {
            Archive a = ArchiveOf(zip);
            if (a == null)
            {
                return InvalidHandle;
            }

            a.Entries = new ArrayList();
            using (ZipFile z = new ZipFile(a.FileName))
            {
                foreach (ZipEntry e in z)
                {
                    a.Entries.Add(e);
                }
            }
            a.Next = 0;
            return Et5ZipFindNext(cp, zip, ref cdr, filename, extraField, extraFieldLen, comment, commentLen);
        }

        public static short Et5ZipFindNext<T>(IntPtr cp, uint zip, ref T cdr, StringBuilder filename,
            byte[] extraField, ushort extraFieldLen, StringBuilder comment, ushort commentLen) where T : struct
        {
            Archive a = ArchiveOf(zip);
            if (a == null || a.Entries == null)
            {
                return InvalidHandle;
            }
            if (a.Next >= a.Entries.Count)
            {
                return NoFilesFound;
            }

            ZipEntry e = (ZipEntry)a.Entries[a.Next++];
            Fill(filename, e.Name, filename.Capacity);
            Fill(comment, e.Comment, commentLen);
            if (e.ExtraData != null)
            {
                Array.Copy(e.ExtraData, extraField, Math.Min(e.ExtraData.Length, Math.Min(extraField.Length, (int)extraFieldLen)));
            }
            cdr = (T)FromBytes(typeof(T), CentralDirectoryRecord(e));
            return NoProblem;
        }

        public static short Et5ZipComment(IntPtr cp, uint zip, StringBuilder comment, ushort commentLen)
        {
            Archive a = ArchiveOf(zip);
            if (a == null)
            {
                return InvalidHandle;
            }

            using (ZipFile z = new ZipFile(a.FileName))
            {
                Fill(comment, z.ZipFileComment, commentLen);
            }
            return NoProblem;
        }

        public static short Et5ZipNewComment(IntPtr cp, uint zip, string comment)
        {
            Archive a = ArchiveOf(zip);
            if (a == null)
            {
                return InvalidHandle;
            }
            if (!a.Writable)
            {
                return BadFileMode;
            }

            using (ZipFile z = new ZipFile(a.FileName))
            {
                z.BeginUpdate();
                z.SetComment(comment);
                z.CommitUpdate();
            }
            return NoProblem;
        }

        /// <summary>
        /// Adds the files that the include specs name (wildcards in the last part, names relative
        /// to the current directory) and the exclude specs do not.
        /// </summary>
        public static short Et5Zip(IntPtr cp, ref uint zip, string includeSpec, string excludeSpec, string switches)
        {
            Archive a = ArchiveOf(zip);
            if (a == null)
            {
                return InvalidHandle;
            }
            if (!a.Writable)
            {
                return BadFileMode;
            }

            Regex[] exclude = Patterns(excludeSpec);
            ArrayList files = new ArrayList();
            foreach (string spec in Specs(includeSpec))
            {
                string dir = Path.GetDirectoryName(spec);
                string[] found = (spec.IndexOfAny(new char[] { '*', '?' }) != -1)
                    ? Directory.GetFiles(dir == string.Empty ? "." : dir, Path.GetFileName(spec))
                    : (System.IO.File.Exists(spec) ? new string[] { spec } : new string[0]);
                foreach (string f in found)
                {
                    string name = (dir == string.Empty) ? Path.GetFileName(f) : f;
                    if (!Matches(exclude, ZipEntry.CleanName(name)))
                    {
                        files.Add(name);
                    }
                }
            }
            if (files.Count == 0)
            {
                return NothingToDo;
            }

            long total = 0;
            foreach (string f in files)
            {
                total += new FileInfo(f).Length;
            }

            long done = 0;
            using (ZipFile z = new ZipFile(a.FileName))
            {
                z.BeginUpdate();
                foreach (string f in files)
                {
                    ZipEntry e = z.EntryFactory.MakeFileEntry(f, ZipEntry.CleanName(f), true);
                    z.Add(new FileSource(a, f, done, total), e);
                    done += new FileInfo(f).Length;
                }
                z.CommitUpdate();
            }
            Status(a, OperationZip, string.Empty, 0, 0, total, total);
            return NoProblem;
        }

        /// <summary>
        /// Restores the entries that the include specs name (all when there are none) and the
        /// exclude specs do not.
        /// </summary>
        public static short Et5UnZip(IntPtr cp, ref uint zip, string destination, string includeSpec, string excludeSpec, string switches)
        {
            Archive a = ArchiveOf(zip);
            if (a == null)
            {
                return InvalidHandle;
            }

            Regex[] include = Patterns(includeSpec);
            Regex[] exclude = Patterns(excludeSpec);
            int count = 0;
            using (ZipFile z = new ZipFile(a.FileName))
            {
                foreach (ZipEntry e in z)
                {
                    if (!e.IsFile || (include.Length > 0 && !Matches(include, e.Name)) || Matches(exclude, e.Name))
                    {
                        continue;
                    }

                    string target = Path.Combine(destination, e.Name.Replace('/', Path.DirectorySeparatorChar));
                    Directory.CreateDirectory(Path.GetDirectoryName(target));
                    Status(a, OperationUnzip, e.Name, e.Size, 0, 0, 0);
                    using (Stream input = z.GetInputStream(e))
                    using (Stream output = System.IO.File.Create(target))
                    {
                        byte[] buffer = new byte[65536];
                        long written = 0;
                        int n;
                        while ((n = input.Read(buffer, 0, buffer.Length)) > 0)
                        {
                            output.Write(buffer, 0, n);
                            written += n;
                            Status(a, OperationUnzip, e.Name, e.Size, written, 0, 0);
                        }
                    }
                    System.IO.File.SetLastWriteTime(target, e.DateTime);
                    count++;
                }
            }
            return (count == 0) ? NothingToDo : NoProblem;
        }

        /// <summary>Hands SharpZipLib a file when it writes it, telling the print routine first.</summary>
        private class FileSource : IStaticDataSource
        {
            private Archive _archive;
            private string _file;
            private long _done, _total;

            public FileSource(Archive archive, string file, long done, long total)
            {
                _archive = archive;
                _file = file;
                _done = done;
                _total = total;
            }

            public Stream GetSource()
            {
                Status(_archive, OperationZip, _file, 0, 0, _done, _total);
                return System.IO.File.OpenRead(_file);
            }
        }

        private static Session SessionOf(IntPtr cp)
        {
            return (Session)GCHandle.FromIntPtr(cp).Target;
        }

        private static Archive ArchiveOf(uint zip)
        {
            lock (_archives)
            {
                return (Archive)_archives[zip];
            }
        }

        private static bool IsZip(string filename)
        {
            try
            {
                using (ZipFile z = new ZipFile(filename))
                {
                    return true;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        private static void Fill(StringBuilder sb, string value, int capacity)
        {
            sb.Length = 0;
            value = value ?? string.Empty;
            sb.Append(value.Length < capacity ? value : value.Substring(0, Math.Max(0, capacity - 1)));
        }

        /// <summary>Splits a spec list: quoted names, or names separated by spaces.</summary>
        private static string[] Specs(string spec)
        {
            ArrayList list = new ArrayList();
            if (spec != null)
            {
                foreach (Match m in Regex.Matches(spec, "\"([^\"]*)\"|(\\S+)"))
                {
                    string s = m.Groups[1].Success ? m.Groups[1].Value : m.Groups[2].Value;
                    if (s != string.Empty)
                    {
                        list.Add(s.Replace('\\', Path.DirectorySeparatorChar));
                    }
                }
            }
            return (string[])list.ToArray(typeof(string));
        }

        /// <summary>Each spec as a pattern over entry names: '*' and '?' stay within one folder, case is ignored.</summary>
        private static Regex[] Patterns(string spec)
        {
            string[] specs = Specs(spec);
            Regex[] res = new Regex[specs.Length];
            for (int i = 0; i < specs.Length; i++)
            {
                string p = Regex.Escape(ZipEntry.CleanName(specs[i])).Replace(@"\*", "[^/]*").Replace(@"\?", "[^/]");
                res[i] = new Regex("^" + p + "$", RegexOptions.IgnoreCase);
            }
            return res;
        }

        private static bool Matches(Regex[] patterns, string name)
        {
            foreach (Regex r in patterns)
            {
                if (r.IsMatch(name))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>The entry's 46-byte central directory header, as the native record lays it out.</summary>
        private static byte[] CentralDirectoryRecord(ZipEntry e)
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter w = new BinaryWriter(ms);
            w.Write((uint)0x02014b50);
            w.Write((ushort)((e.HostSystem << 8) | e.VersionMadeBy));
            w.Write((ushort)e.Version);
            w.Write((ushort)e.Flags);
            w.Write((short)e.CompressionMethod);
            w.Write((ushort)(e.DosTime & 0xffff));
            w.Write((ushort)((e.DosTime >> 16) & 0xffff));
            w.Write((int)e.Crc);
            w.Write((int)e.CompressedSize);
            w.Write((int)e.Size);
            w.Write((ushort)Encoding.UTF8.GetByteCount(e.Name));
            w.Write((ushort)(e.ExtraData == null ? 0 : e.ExtraData.Length));
            w.Write((ushort)(e.Comment == null ? 0 : Encoding.UTF8.GetByteCount(e.Comment)));
            w.Write((ushort)0);
            w.Write((ushort)0);
            w.Write((uint)e.ExternalFileAttributes);
            w.Write((int)e.Offset);
            return ms.ToArray();
        }

        /// <summary>
        /// Calls the print routine with a status CPRINTDATA: two 256-byte ANSI names, eight Int32
        /// (total, current, comp, pass, archive current, archive total, ident1, ident2), six Int16
        /// (operation, method, pass, message type, message code, disk) and two UInt16 (date, time).
        /// </summary>
        private static void Status(Archive a, short operation, string file, long totalSize, long currentByte, long arcCurrentByte, long arcTotalBytes)
        {
            Session s = a.Session;
            if (s.Print == null || !s.Display)
            {
                return;
            }

            Type t = s.Print.GetType().GetMethod("Invoke").GetParameters()[0].ParameterType.GetElementType();
            byte[] b = new byte[Marshal.SizeOf(t)];
            PutName(b, 0, a.FileName);
            PutName(b, 256, file);
            int[] ints = { (int)totalSize, (int)currentByte, 0, 0, (int)arcCurrentByte, (int)arcTotalBytes, s.Ident1, s.Ident2 };
            Buffer.BlockCopy(ints, 0, b, 512, 32);
            short[] shorts = { operation, 0, 0, MessageTypeStatus, 0, 0 };
            Buffer.BlockCopy(shorts, 0, b, 544, 12);
            s.Print.DynamicInvoke(new object[] { FromBytes(t, b) });
        }

        private static void PutName(byte[] b, int offset, string name)
        {
            byte[] n = Encoding.Default.GetBytes(name ?? string.Empty);
            Array.Copy(n, 0, b, offset, Math.Min(n.Length, 255));
        }

        private static object FromBytes(Type t, byte[] b)
        {
            GCHandle h = GCHandle.Alloc(b, GCHandleType.Pinned);
            try
            {
                return Marshal.PtrToStructure(h.AddrOfPinnedObject(), t);
            }
            finally
            {
                h.Free();
            }
        }
    }
}
