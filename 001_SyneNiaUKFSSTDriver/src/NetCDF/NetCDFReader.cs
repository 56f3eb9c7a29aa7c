/*
 * Parses the header of a classic netCDF file (CDF-1, or CDF-2 with 64-bit offsets) into
 * dictionaries of global attributes and variables, and reads a variable's data only when asked, by
 * seeking into the file. ImportFile must run first. Before it, the dictionaries are empty, and
 * NumRecords and RecordSize, which every record variable's offsets depend on, are zero. Each
 * NetCDFVar keeps a reference to its reader and reopens the file for each GetData call. It reads
 * one big-endian element per seek, at an offset built from its begin offset, its row-major
 * position and, for record variables, the record index times RecordSize.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SyneNia.NetCDFInterface
{
    /// <summary>
    /// Reads a classic netCDF file (the CDF-1 and the 64-bit offset CDF-2 formats): its dimensions,
    /// global attributes and variables. The data of a variable is read when it is asked for.
    /// </summary>
    public class NetCDFReader
    {
        /// <summary>
        /// Header tags that introduce the dimension, variable and attribute lists. An absent list
        /// is written as a zero tag and a zero count.
        /// </summary>
        private const int NC_DIMENSION = 10;
        private const int NC_VARIABLE = 11;
        private const int NC_ATTRIBUTE = 12;

        /// <summary>
        /// Kept so that every NetCDFVar can reopen the file by this path.
        /// </summary>
        private readonly string path;
        /// <summary>
        /// Indexed by dimension id. The record dimension is stored with its header length, 0.
        /// </summary>
        private readonly List<int> dimLengths = new List<int>();
        private readonly Dictionary<string, Array> attributes = new Dictionary<string, Array>();
        /// <summary>
        /// Keyed by name. A repeated name replaces the earlier variable.
        /// </summary>
        private readonly Dictionary<string, NetCDFVar> variables = new Dictionary<string, NetCDFVar>();

        public NetCDFReader(string path)
        {
            this.path = path;
        }

        internal string Path { get { return path; } }

        /// <summary>The number of records along the unlimited dimension.</summary>
        internal int NumRecords { get; private set; }

        /// <summary>The bytes of one record: the record slices of all record variables.</summary>
        internal long RecordSize { get; private set; }

        /// <summary>
        /// Reads the header: dimensions, global attributes and the variables' shapes and offsets.
        /// </summary>
        public void ImportFile()
        {
            using (BinaryReader r = new BinaryReader(File.OpenRead(path)))
            {
                byte[] magic = r.ReadBytes(4);
                // The magic is "CDF" followed by version byte 1 (32-bit offsets) or 2 (64-bit
                // offsets). Anything else, including a file shorter than 4 bytes, is refused.
                if (magic.Length < 4 || magic[0] != 'C' || magic[1] != 'D' || magic[2] != 'F' || (magic[3] != 1 && magic[3] != 2))
                    throw new InvalidDataException(path + " is not a classic netCDF file");
                bool offset64 = magic[3] == 2;
                NumRecords = ReadInt(r);

                int tag = ReadInt(r);
                int count = ReadInt(r);
                // A list with the wrong tag is accepted only when its count is 0, which is how an
                // absent list is encoded.
                if (tag != NC_DIMENSION && count != 0)
                    throw new InvalidDataException("netCDF dimension list expected");
                int recordDim = -1;
                for (int i = 0; i < count; i++)
                {
                    ReadName(r);
                    int length = ReadInt(r);
                    // The unlimited dimension has length 0 in the header. Its id is remembered so
                    // that variables using it first can be marked as record variables.
                    if (length == 0)
                        recordDim = i;
                    dimLengths.Add(length);
                }

                ReadAttributes(r, attributes);

                tag = ReadInt(r);
                count = ReadInt(r);
                if (tag != NC_VARIABLE && count != 0)
                    throw new InvalidDataException("netCDF variable list expected");
                List<NetCDFVar> recordVars = new List<NetCDFVar>();
                for (int i = 0; i < count; i++)
                {
                    string name = ReadName(r);
                    int rank = ReadInt(r);
                    int[] shape = new int[rank];
                    bool isRecord = false;
                    for (int d = 0; d < rank; d++)
                    {
                        int dimId = ReadInt(r);
                        // Only a first dimension can make a variable a record variable.
                        isRecord |= d == 0 && dimId == recordDim;
                        // An id outside the dimension list makes the List indexer throw.
                        shape[d] = dimLengths[dimId];
                    }
                    Dictionary<string, Array> varAttributes = new Dictionary<string, Array>();
                    ReadAttributes(r, varAttributes);
                    int type = ReadInt(r);
                    // Read as unsigned, so that a size above int.MaxValue does not turn negative.
                    long vsize = (uint)ReadInt(r);
                    // CDF-2 stores begin in 8 bytes. CDF-1 stores it in 4, read as unsigned.
                    long begin = offset64 ? ReadLong(r) : (uint)ReadInt(r);
                    if (isRecord)
                        shape[0] = NumRecords;
                    NetCDFVar v = new NetCDFVar(this, name, type, shape, isRecord, begin, vsize, varAttributes);
                    variables[name] = v;
                    if (isRecord)
                        recordVars.Add(v);
                }
                // With a single record variable the record holds its slice unpadded.
                if (recordVars.Count == 1)
                    RecordSize = recordVars[0].SliceBytes();
                else
                    foreach (NetCDFVar v in recordVars)
                        RecordSize += v.VSize;
            }
        }

        /// <summary>The variable of that name, or null.</summary>
        public NetCDFVar GetVariable(string name)
        {
            // Returns null for an unknown name, and for every name before ImportFile.
            NetCDFVar v;
            return variables.TryGetValue(name, out v) ? v : null;
        }

        /// <summary>The global attribute of that name (text as char[]), or null.</summary>
        public Array GetAttribute(string name)
        {
            Array a;
            return attributes.TryGetValue(name, out a) ? a : null;
        }

        /// <summary>
        /// An attribute list is: tag, count, then for each attribute its name, type, value count,
        /// values and padding to 4 bytes. Example: 5 shorts take 10 bytes and 2 padding bytes. 3
        /// chars take 3 bytes and 1 padding byte.
        /// </summary>
        private static void ReadAttributes(BinaryReader r, Dictionary<string, Array> into)
        {
            int tag = ReadInt(r);
            int count = ReadInt(r);
            if (tag != NC_ATTRIBUTE && count != 0)
                throw new InvalidDataException("netCDF attribute list expected");
            for (int i = 0; i < count; i++)
            {
                string name = ReadName(r);
                int type = ReadInt(r);
                int n = ReadInt(r);
                // ElementType throws InvalidDataException for an unknown type code before anything
                // is read.
                Array values = Array.CreateInstance(NetCDFVar.ElementType(type), n);
                for (int k = 0; k < n; k++)
                    values.SetValue(ReadValue(r, type), k);
                int bytes = n * NetCDFVar.ElementSize(type);
                // The expression (4 - bytes % 4) % 4 gives 0 for aligned data rather than 4.
                r.ReadBytes((4 - bytes % 4) % 4);
                into[name] = values;
            }
        }

        /// <summary>
        /// A name is its byte length, its UTF-8 bytes and padding to 4 bytes. For example, "lat" (n
        /// = 3) is followed by 1 padding byte.
        /// </summary>
        private static string ReadName(BinaryReader r)
        {
            int n = ReadInt(r);
            string name = Encoding.UTF8.GetString(r.ReadBytes(n));
            r.ReadBytes((4 - n % 4) % 4);
            return name;
        }

        /// <summary>
        /// Assembles a big-endian int by hand, because BinaryReader.ReadInt32 is little-endian. A
        /// short read throws rather than returning a partial value.
        /// </summary>
        internal static int ReadInt(BinaryReader r)
        {
            byte[] b = r.ReadBytes(4);
            if (b.Length < 4)
                throw new EndOfStreamException();
            return (b[0] << 24) | (b[1] << 16) | (b[2] << 8) | b[3];
        }

        private static long ReadLong(BinaryReader r)
        {
            // The low word is cast to uint, so its sign bit does not spread into the high 32 bits.
            return ((long)ReadInt(r) << 32) | (uint)ReadInt(r);
        }

        /// <summary>One big-endian value of a netCDF type.</summary>
        internal static object ReadValue(BinaryReader r, int type)
        {
            // On a little-endian host the bytes are reversed, so that BitConverter sees native
            // order. Single-byte types are unaffected.
            byte[] b = r.ReadBytes(NetCDFVar.ElementSize(type));
            if (BitConverter.IsLittleEndian)
                Array.Reverse(b);
            switch (type)
            {
                case 1: return (sbyte)b[0];
                // A netCDF char is one byte, widened to a .NET char of that code.
                case 2: return (char)b[0];
                case 3: return BitConverter.ToInt16(b, 0);
                case 4: return BitConverter.ToInt32(b, 0);
                case 5: return BitConverter.ToSingle(b, 0);
                case 6: return BitConverter.ToDouble(b, 0);
                default: throw new InvalidDataException("Unknown netCDF type " + type);
            }
        }
    }

    /// <summary>
    /// A variable of a classic netCDF file: its attributes and its data.
    /// </summary>
    public class NetCDFVar
    {
        /// <summary>
        /// Supplies the path to reopen and the RecordSize used to step between records.
        /// </summary>
        private readonly NetCDFReader file;
        private readonly int type;
        private readonly int[] shape;
        private readonly bool isRecord;
        /// <summary>
        /// Byte offset of the first element. For a record variable, this is the offset of its slice
        /// in the first record.
        /// </summary>
        private readonly long begin;
        private readonly Dictionary<string, Array> attributes;

        internal NetCDFVar(NetCDFReader file, string name, int type, int[] shape, bool isRecord, long begin, long vsize, Dictionary<string, Array> attributes)
        {
            this.file = file;
            Name = name;
            this.type = type;
            this.shape = shape;
            this.isRecord = isRecord;
            this.begin = begin;
            VSize = vsize;
            this.attributes = attributes;
        }

        public string Name { get; private set; }

        /// <summary>
        /// The header's vsize. Summed over the record variables to give RecordSize when there is
        /// more than one.
        /// </summary>
        internal long VSize { get; private set; }

        /// <summary>The variable's attribute of that name (text as char[]), or null.</summary>
        public Array GetAttribute(string name)
        {
            Array a;
            return attributes.TryGetValue(name, out a) ? a : null;
        }

        /// <summary>All the data, as a one-dimensional array of the variable's type.</summary>
        public Array GetData()
        {
            // Reads the whole variable as one block from all-zero origins, then copies it out.
            // Enumerating a multi-dimensional Array visits the last index fastest, so the flat
            // result is in row-major order.
            int[] origin = new int[shape.Length];
            Array data = GetData(origin, shape);
            Array flat = Array.CreateInstance(ElementType(type), data.Length);
            int i = 0;
            foreach (object o in data)
                flat.SetValue(o, i++);
            return flat;
        }

        /// <summary>
        /// The block of the data that starts at origin with the given shape, as an array with one
        /// dimension per dimension of the variable.
        /// </summary>
        public Array GetData(int[] origin, int[] count)
        {
            // Both origin and count need exactly one entry per dimension, and each block must fit:
            // origin + count cannot exceed that dimension's length.
            if (origin.Length != shape.Length || count.Length != shape.Length)
                throw new ArgumentException("origin and shape must have one entry per dimension of " + Name);
            for (int d = 0; d < shape.Length; d++)
                if (origin[d] < 0 || count[d] < 0 || origin[d] + count[d] > shape[d])
                    throw new ArgumentOutOfRangeException("origin", "The block lies outside " + Name);
            Array result = Array.CreateInstance(ElementType(type), count.Length == 0 ? new int[] { 1 } : count);
            // Any zero count gives an empty array without opening the file.
            if (result.Length == 0)
                return result;
            int size = ElementSize(type);
            using (BinaryReader r = new BinaryReader(File.OpenRead(file.Path)))
            {
                int[] index = new int[count.Length];
                // Starts at the all-zero index and lets Next advance it like an odometer, so each
                // element of the block is read once.
                do
                {
                    r.BaseStream.Seek(Offset(origin, index, size), SeekOrigin.Begin);
                    result.SetValue(NetCDFReader.ReadValue(r, type), index);
                } while (Next(index, count));
            }
            return result;
        }

        /// <summary>
        /// Builds the row-major element number over the non-record dimensions, then adds whole
        /// records for the first index. Example: shape [N,3,4], origin [0,1,2], index [2,0,1]. At
        /// d=1, element = 1. At d=2, element = 1*4 + 3 = 7. So the offset is begin + 2*RecordSize +
        /// 7*size.
        /// </summary>
        private long Offset(int[] origin, int[] index, int size)
        {
            long offset = begin;
            long element = 0;
            for (int d = isRecord ? 1 : 0; d < shape.Length; d++)
                element = element * shape[d] + origin[d] + index[d];
            if (isRecord)
                offset += (origin[0] + index[0]) * file.RecordSize;
            return offset + element * size;
        }

        /// <summary>
        /// Increments the last index and carries leftwards. With count [2,3], [0,2] becomes [1,0],
        /// and [1,2] wraps to all zeros and returns false, which ends the read loop.
        /// </summary>
        private static bool Next(int[] index, int[] count)
        {
            for (int d = index.Length - 1; d >= 0; d--)
            {
                if (++index[d] < count[d])
                    return true;
                index[d] = 0;
            }
            return false;
        }

        /// <summary>The bytes of one record's slice of a record variable.</summary>
        internal long SliceBytes()
        {
            // Element size times every dimension but the record one. Example: a float variable of
            // shape [N,10,20] gives 4*10*20 = 800 bytes.
            long n = ElementSize(type);
            for (int d = 1; d < shape.Length; d++)
                n *= shape[d];
            return n;
        }

        internal static Type ElementType(int type)
        {
            switch (type)
            {
                case 1: return typeof(sbyte);
                case 2: return typeof(char);
                case 3: return typeof(short);
                case 4: return typeof(int);
                case 5: return typeof(float);
                case 6: return typeof(double);
                default: throw new InvalidDataException("Unknown netCDF type " + type);
            }
        }

        /// <summary>
        /// The byte sizes of the six classic types: byte and char 1, short 2, int and float 4,
        /// double 8.
        /// </summary>
        internal static int ElementSize(int type)
        {
            switch (type)
            {
                case 1:
                case 2: return 1;
                case 3: return 2;
                case 4:
                case 5: return 4;
                case 6: return 8;
                default: throw new InvalidDataException("Unknown netCDF type " + type);
            }
        }
    }
}
