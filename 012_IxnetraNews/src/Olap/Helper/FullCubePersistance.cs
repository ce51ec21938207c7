/*
 * Saves a FullCube to a binary stream and loads it back. The stream starts with a length-prefixed
 * block holding the serialized OlapCube. One record per dimension follows, made of a flag byte, a
 * text header block, an uncompressed size and a deflate-compressed member block. The member block
 * holds type entries, two child-position bits per member, and one tab-separated line per member in
 * depth-first order. Save checks ID and name patterns so that brackets and parent prefixes can be
 * left out of the stream and rebuilt on load. Load can keep each dimension compressed until
 * PopulateDimension runs on it.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Text;
using Ixnetra.News.Entities;
using Ixnetra.News.Server.Persistance;
using Ixnetra.News.Serializing;
using ICSharpCode.SharpZipLib.Zip;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;

namespace Ixnetra.News.Olap.Helper
{

    public partial class FullCubePersistance
    {

        /// <summary>
        /// Flag-byte bits record which ID and name reductions Save applied to every member of a
        /// dimension, and PopulateDimension reverses each one. Bit 0x10 marks UTF-16 text instead
        /// of UTF-8.
        /// </summary>
        const byte AllMembersIdsHaveBrackets_Mask = 0x01;
        const byte AllMembersNamesHaveBrackets_Mask = 0x02;
        const byte AllMembersExtendParentId_Mask = 0x04;
        const byte AllMembersExtendParentIdFromLabel_Mask = 0x08;
        const byte useUnicode_Mask = 0x010;

        /// <summary>
        /// Each member has a 2-bit value in the child-bits array. Bit 0 marks the first child of
        /// its parent and bit 1 the last child, so an only child has both bits (3).
        /// </summary>
        const byte FIRST_CHILD_MASK = 0x01;

        const byte LAST_CHILD_MASK = 0x02;


        #region Public Members

        public FullCubePersistance()
        {
        }

        /// <summary>
        /// FileMode.Create creates the file, or truncates it if it already exists.
        /// </summary>
        public void Save(string filename, FullCube cube, bool useUnicode)
        {
            using (System.IO.FileStream fs = new System.IO.FileStream(filename, System.IO.FileMode.Create))
            {
                Save(fs, cube, useUnicode);
                fs.Close();
            }
        }

        /// <summary>
        /// Unzipping is delayed by default, so dimensions stay compressed until PopulateDimension
        /// is called for them.
        /// </summary>
        public FullCube Load(System.IO.Stream streamIn)
        {
            return Load(streamIn, true);
        }

        public FullCube Load(string filename)
        {
            return Load(filename, true);
        }

        /// <summary>
        /// FileMode.Open requires the file to exist already.
        /// </summary>
        public FullCube Load(string filename, bool DelayUnzipping)
        {
            using (System.IO.FileStream fs = new System.IO.FileStream(filename, System.IO.FileMode.Open))
            {
                return Load(fs, DelayUnzipping);
            }
        }


        #endregion

        #region Private Members

        /// <summary>
        /// The first block must hold an OlapCube, or the cast throws.
        /// </summary>
        private OlapCube GetOlapCube(System.IO.Stream streamIn)
        {
            byte[] olapCubeInserialized = ReadBlock(streamIn);
            Serializator S = new Serializator();
            return (OlapCube)S.Deserialize(new System.IO.MemoryStream(olapCubeInserialized));
        }

        public FullCube Load(System.IO.Stream streamIn, bool DelayUnzipping)
        {
            FullCube result = new FullCube();
            result.OlapCube = GetOlapCube(streamIn);
            // Records are read until Position reaches Length, so streamIn must be seekable. Any
            // trailing bytes are read as another dimension record.
            while (streamIn.Position < streamIn.Length)
            {
                Dimension d = new Dimension(result);
                // The flag byte is read before the header because its 0x10 bit tells which
                // encoding the header uses.
                byte flags = (byte)streamIn.ReadByte();
                bool useUnicode = (flags & useUnicode_Mask) != 0;
                byte[] headerBytes = ReadBlock(streamIn);
                string load = ByteToString(headerBytes, useUnicode);
                // The header fields are 0 name, 1 dimension type, 2 total members, 3 "Root"/"Non
                // Root" or empty, 4 default ID, 5 default name, 6 default type and 7 shadowed ID.
                // Each field ends in '\n', so the split leaves an empty last entry. With no
                // default member, that empty entry is field 3. For a non-shadow default member, it
                // is field 7, which is then ignored.
                string[] dimHeader = load.Split('\n');
                d.Name = dimHeader[0];
                d.DimensionType = (DimensionTypeEnum)int.Parse(dimHeader[1]);
                d.TotalMembers = int.Parse(dimHeader[2]);
                if (dimHeader[3].Length > 0)
                {
                    // A non-root default member turns delayed unzipping off. The parameter itself
                    // is overwritten, so every later dimension in this load is populated at once
                    // too.
                    if (dimHeader[3] != "Root")
                        DelayUnzipping = false;
                    MemberType type = (MemberType)int.Parse(dimHeader[6]);
                    Member defMem = GetNewMember(type, dimHeader[4], dimHeader[5], dimHeader[7]);
                    d.DefaultMember = defMem;
                }
                // This is the uncompressed size that SaveDimension wrote; Expand inflates up to
                // this many bytes.
                int rawSize = ReadInt(streamIn);
                byte[] rawData = ReadBlock(streamIn);
                // The compressed bytes, size and flags stay on the dimension for a later
                // PopulateDimension call.
                d.rawData = rawData;
                d.rawDataSize = rawSize;
                d.rawDataFlags = flags;
                if (!DelayUnzipping)
                    PopulateDimension(d);
                result.Dimensions.Add(d);
            }
            return result;
        }

        /// <summary>
        /// Inflates the dimension's stored block and rebuilds its member tree. It then clears
        /// rawData, the size and the flags, so it must run only once per dimension.
        /// </summary>
        internal void PopulateDimension(Dimension d)
        {
            bool AllMembersIdsHaveBrackets = (d.rawDataFlags & AllMembersIdsHaveBrackets_Mask) != 0;
            bool AllMembersNamesHaveBrackets = (d.rawDataFlags & AllMembersNamesHaveBrackets_Mask) != 0;
            bool AllMembersExtendParentId = (d.rawDataFlags & AllMembersExtendParentId_Mask) != 0;
            bool AllMembersExtendParentIdFromLabel = (d.rawDataFlags & AllMembersExtendParentIdFromLabel_Mask) != 0;
            bool useUnicode = (d.rawDataFlags & useUnicode_Mask) != 0;

            System.IO.MemoryStream ms = new System.IO.MemoryStream(Expand(d.rawData, d.rawDataSize));
            d.rawData = null;
            d.rawDataFlags = 0;
            d.rawDataSize = 0;

            // The inner blocks come back in the order GetDimesionZippedBlock wrote them: types,
            // child bits, then names.
            byte[] types = ReadBlock(ms);
            byte[] memberMemberChildBitValue = ReadBlock(ms);
            byte[] members = ReadBlock(ms);
            ms.Close();

            string sload;
            if (useUnicode)
                sload = Encoding.Unicode.GetString(members);
            else
                sload = Encoding.UTF8.GetString(members);
            members = null;

            // Each line describes one member, in depth-first order. The final '\n' leaves an empty
            // last entry, which the length check below skips.
            string[] dimMembers = sload.Split('\n');
            sload = null;

            // This stack holds the open parents. A member with the first-child bit pushes the
            // previous member, and a member with the last-child bit pops it.
            ArrayList memberStack = new ArrayList();
            int memberCount = 0;
            int currentType = 0;
            Member lastMember = null;

            for (int i = 0; i < dimMembers.Length; i++)
            {
                string memberDesc = dimMembers[i];
                if (memberDesc.Length > 0)
                {
                    lastMember = CreateMemberFromString(
                                                            memberDesc, memberStack, lastMember, memberCount,
                                                            AllMembersIdsHaveBrackets,
                                                            AllMembersNamesHaveBrackets,
                                                            AllMembersExtendParentId,
                                                            AllMembersExtendParentIdFromLabel,
                                                            useUnicode,
                                                            memberMemberChildBitValue,
                                                            types, ref currentType,
                                                            d);
                    // The first non-empty line becomes the dimension root.
                    if (d.Root == null)
                        d.Root = lastMember;
                    // Members are numbered by their order among the non-empty lines. SorterDefault
                    // uses this number as the item position.
                    lastMember.PositionInDimension = (uint)memberCount;
                    memberCount++;
                }
            }
            d.rawData = null;
        }

        /// <summary>
        /// Builds one member from its line and links it under the parent on top of memberStack. For
        /// example, root R with children A and B, where A has child C, is saved as R, A, C, B with
        /// bits 0, 1, 3, 2. A (bit 1) pushes R. C (bit 3) pushes A, links under A, then pops A. B
        /// (bit 2) links under R and pops R.
        /// </summary>
        private Member CreateMemberFromString(string memberDesc, ArrayList memberStack, Member lastMember,
                                                                            int memberCount,
                                                                            bool AllMembersIdsHaveBrackets,
                                                                            bool AllMembersNamesHaveBrackets,
                                                                            bool AllMembersExtendParentId,
                                                                            bool AllMembersExtendParentIdFromLabel,
                                                                            bool useUnicode,
                                                                            byte[] bits,
                                                                            byte[] typesArr, ref int currentType, Dimension d)
        {
            string[] memberItems = memberDesc.Split('\t');
            MemberType memberType = GetMemberType(memberCount, typesArr, ref currentType);
            byte memberChildBits = GetMemberBits(memberCount, bits);
            // In depth-first order, the member on the previous line is the parent of a first
            // child.
            if ((memberChildBits & FIRST_CHILD_MASK) > 0)
                memberStack.Add(lastMember);
            Member parent;
            if (memberStack.Count > 0)
                parent = (Member)memberStack[memberStack.Count - 1];
            else
                parent = null;
            string memberName = memberItems[0];
            string memberId = memberItems[1];
            string shadowedMemberId;
            // Only shadow lines carry a third field, the shadowed member's ID.
            if (memberType == MemberType.Shadow)
                shadowedMemberId = memberItems[2];
            else
                shadowedMemberId = null;

            if (AllMembersNamesHaveBrackets)
                memberName = "[" + memberName + "]";
            if (memberId.Length > 0)
            {
                if (AllMembersIdsHaveBrackets)
                    memberId = "[" + memberId + "]";
            }
            // When rebuilding from the label, the stored ID (saved empty) is ignored. For example,
            // parent "[Geo].[EU]" with name "FR" gives "[Geo].[EU].[FR]", and a root named "A" in
            // dimension "D" gives "[D].[A]".
            if (AllMembersExtendParentIdFromLabel)
                if (parent != null)
                    memberId = parent.ID + ".[" + memberName + "]";
                else
                    memberId = "[" + d.Name + "].[" + memberName + "]";
            else if (AllMembersExtendParentId && parent != null)
                memberId = parent.ID + "." + memberId;

            Member newMem = GetNewMember(memberType, memberId, memberName, shadowedMemberId);
            // If the header's default member has the same ID, that same object goes into the tree
            // instead of a fresh copy.
            if (d.DefaultMember != null && newMem.ID == d.DefaultMember.ID)
                newMem = d.DefaultMember;
            if (parent != null)
            {
                if (parent.Children == null)
                    parent.Children = new System.Collections.ArrayList();
                parent.Children.Add(newMem);
                newMem.Parent = parent;
            }
            if ((memberChildBits & LAST_CHILD_MASK) > 0)
                memberStack.RemoveAt(memberStack.Count - 1);
            return newMem;
        }

        /// <summary>
        /// typesArr holds 5-byte entries (an int member index, then a type byte) for non-standard
        /// members only, in increasing index order. currentType is a cursor that moves past an
        /// entry only when its index matches. For example, with entries for members 0 and 7, member
        /// 0 consumes bytes 0-4, members 1-6 return Standard, and member 7 reads at offset 5.
        /// </summary>
        private MemberType GetMemberType(int memberItem, byte[] typesArr, ref int currentType)
        {
            if (currentType >= typesArr.Length)
                return MemberType.Standard;
            int n = BitConverter.ToInt32(typesArr, currentType);
            if (n == memberItem)
            {
                MemberType result = (MemberType)typesArr[currentType + 4];
                currentType += 4 + 1;
                return result;
            }
            return MemberType.Standard;
        }

        /// <summary>
        /// Inflates arr until expandedSize bytes are produced or the inflater stops returning data.
        /// A shorter stream gives a shorter array without an error.
        /// </summary>
        private byte[] Expand(byte[] arr, int expandedSize)
        {
            System.IO.MemoryStream memStream = new System.IO.MemoryStream(arr);
            InflaterInputStream inStream = new InflaterInputStream(memStream);
            System.IO.BinaryReader br = new System.IO.BinaryReader(inStream);
            System.IO.MemoryStream expanded = new System.IO.MemoryStream();
            byte[] buffer = new byte[4096];
            int remaining = expandedSize;
            while (remaining > 0)
            {
                int read = br.Read(buffer, 0, Math.Min(buffer.Length, remaining));
                if (read <= 0)
                    break;
                expanded.Write(buffer, 0, read);
                remaining -= read;
            }
            byte[] deflated = expanded.ToArray();
            expanded.Close();
            br.Close();
            memStream.Close();
            inStream.Close();
            return deflated;
        }

        /// <summary>
        /// Deflates with SharpZipLib defaults. Close finishes the deflate stream, and MemoryStream
        /// still allows ToArray after closing.
        /// </summary>
        private byte[] Compress(byte[] arr)
        {
            System.IO.MemoryStream memStream = new System.IO.MemoryStream();
            DeflaterOutputStream outStream = new DeflaterOutputStream(memStream);
            outStream.Write(arr, 0, arr.Length);
            outStream.Flush();
            outStream.Close();
            byte[] deflated = memStream.ToArray();
            memStream.Close();
            return deflated;
        }

        /// <summary>
        /// Sets the password to empty on the caller's own OlapCube object before serializing it.
        /// </summary>
        private void PutOlapCube(System.IO.Stream streamOut, OlapCube olapCube)
        {
            olapCube.Server.Password = "";
            System.IO.MemoryStream olapCubeSerialized = new System.IO.MemoryStream();
            Serializator S = new Serializator();
            S.Serialize(olapCubeSerialized, olapCube);
            olapCubeSerialized.Flush();
            byte[] olapCubeInserialized = olapCubeSerialized.ToArray();
            olapCubeSerialized.Close();
            WriteBlock(streamOut, olapCubeInserialized);
        }


        /// <summary>
        /// Writes the OlapCube block, then one record per dimension in list order; Load reads them
        /// in the same order. The stream is flushed but not closed.
        /// </summary>
        public void Save(System.IO.Stream streamOut, FullCube cube, bool useUnicode)
        {
            PutOlapCube(streamOut, cube.OlapCube);
            for (int i = 0; i < cube.Dimensions.Count; i++)
            {
                Dimension d = (Dimension)cube.Dimensions[i];
                SaveDimension(streamOut, d, useUnicode);
            }
            streamOut.Flush();
        }

        /// <summary>
        /// All flags start true, and CheckMemberCompression clears any that some member breaks. The
        /// bits array stores four members per byte, so 10 members need 3 bytes. TotalMembers must
        /// be at least the member count of the tree, or SetMemberBits indexes past the array.
        /// </summary>
        private void CreateDimensionDataBlocks(Dimension d, out System.IO.MemoryStream types, out System.IO.MemoryStream names, out byte[] bits, bool useUnicode, out byte flags)
        {
            names = new System.IO.MemoryStream();
            types = new System.IO.MemoryStream();
            bits = new byte[(int)Math.Ceiling(d.TotalMembers / 4f)];
            bool AllMembersIdsHaveBrackets = true;
            bool AllMembersNamesHaveBrackets = true;
            bool AllMembersExtendParentId = true;
            bool AllMembersExtendParentIdFromLabel = true;
            CheckMemberCompression(ref AllMembersIdsHaveBrackets, ref AllMembersNamesHaveBrackets, ref AllMembersExtendParentId, ref AllMembersExtendParentIdFromLabel, d.Root, d);
            int count = 0;
            SaveMemberNames(names, bits, types, d.Root, ref count, AllMembersIdsHaveBrackets, AllMembersNamesHaveBrackets, AllMembersExtendParentId, AllMembersExtendParentIdFromLabel, 0, useUnicode);
            // The masks are distinct bits, so adding them works like OR. For example, bracketed
            // IDs and names with UTF-8 text give 0x03.
            flags = (byte)
                ((AllMembersIdsHaveBrackets ? AllMembersIdsHaveBrackets_Mask : 0) +
                (AllMembersNamesHaveBrackets ? AllMembersNamesHaveBrackets_Mask : 0) +
                (AllMembersExtendParentId ? AllMembersExtendParentId_Mask : 0) +
                (AllMembersExtendParentIdFromLabel ? AllMembersExtendParentIdFromLabel_Mask : 0) +
                (useUnicode ? useUnicode_Mask : 0));
        }

        /// <summary>
        /// Packs the types, child bits and names into one buffer and compresses it. The
        /// uncompressed length is returned as expandedSize for the record.
        /// </summary>
        private byte[] GetDimesionZippedBlock(System.IO.MemoryStream types, System.IO.MemoryStream names, byte[] bits, byte flags, out int expandedSize)
        {
            int length = 0;
            System.IO.MemoryStream rawData = new System.IO.MemoryStream();
            WriteBlock(rawData, types);
            WriteBlock(rawData, bits);
            WriteBlock(rawData, names);
            byte[] arr = rawData.ToArray();
            length = arr.Length;
            byte[] result = Compress(arr);
            names.Close();
            types.Close();
            expandedSize = length;
            return result;
        }

        /// <summary>
        /// Reads a 4-byte length, then that many bytes. On a seekable stream, a negative length or
        /// one past the end of the stream throws.
        /// </summary>
        private byte[] ReadBlock(System.IO.Stream sIn)
        {
            int size = ReadInt(sIn);
            if (size < 0 || (sIn.CanSeek && size > sIn.Length - sIn.Position))
                throw new Exception("Invalid block size in cube data");
            byte[] arr = new byte[size];
            sIn.Read(arr, 0, size);
            return arr;
        }

        /// <summary>
        /// Writes four bytes in BitConverter's machine byte order, the same layout that ReadInt
        /// reads.
        /// </summary>
        private void WriteInt(System.IO.Stream sOut, int i)
        {
            byte[] arr = BitConverter.GetBytes(i);
            sOut.Write(arr, 0, arr.Length);
        }

        private int ReadInt(System.IO.Stream sIn)
        {
            byte[] arr = new byte[4];
            sIn.Read(arr, 0, 4);
            return BitConverter.ToInt32(arr, 0);
        }

        private void WriteBlock(System.IO.Stream sOut, byte[] arr)
        {
            WriteInt(sOut, arr.Length);
            sOut.Write(arr, 0, arr.Length);
        }

        /// <summary>
        /// ToArray copies the whole buffer, whatever the stream's current position is.
        /// </summary>
        private void WriteBlock(System.IO.Stream sOut, System.IO.MemoryStream arr)
        {
            arr.Flush();
            WriteBlock(sOut, arr.ToArray());
        }

        /// <summary>
        /// A record is the flag byte, the header block, the uncompressed size and the compressed
        /// block. Load reads them in exactly this order. The flags are only known after the data
        /// blocks are built, which is why those come first.
        /// </summary>
        private void SaveDimension(System.IO.Stream streamOut, Dimension d, bool useUnicode)
        {
            byte[] bits;
            System.IO.MemoryStream names, types;
            byte flags;
            CreateDimensionDataBlocks(d, out types, out names, out bits, useUnicode, out flags);
            int expandedSize;
            byte[] zippedDimensionData = GetDimesionZippedBlock(types, names, bits, flags, out expandedSize);
            streamOut.WriteByte(flags);
            byte[] dimensionHeaderInfo = CreateDimensionHeader(d, useUnicode);
            WriteBlock(streamOut, dimensionHeaderInfo);
            WriteInt(streamOut, expandedSize);
            WriteBlock(streamOut, zippedDimensionData);

        }

        /// <summary>
        /// Lines are joined by '\n', so a name or ID containing '\n' shifts the fields Load reads.
        /// With no default member, fields 3 onward are absent. The shadowed ID that Load expects in
        /// field 7 is written only for a shadow default member.
        /// </summary>
        private byte[] CreateDimensionHeader(Dimension d, bool useUnicode)
        {
            StringBuilder save = new StringBuilder();
            save.Append(d.Name + "\n");
            save.Append(((int)d.DimensionType).ToString() + "\n");
            save.Append(d.TotalMembers.ToString() + "\n");
            if (d.DefaultMember != null)
            {
                if (d.DefaultMember.Parent == null)
                    save.Append("Root\n");
                else
                    save.Append("Non Root\n");
                save.Append(d.DefaultMember.ID.ToString() + "\n");
                save.Append(d.DefaultMember.Name.ToString() + "\n");
                save.Append(((int)d.DefaultMember.MemberType).ToString() + "\n");
                if (d.DefaultMember is ShadowMember)
                    save.Append(((ShadowMember)d.DefaultMember).ShadowedMemberId + "\n");
            }
            return StringToBytes(save.ToString(), useUnicode);
        }

        /// <summary>
        /// Walks the tree depth-first and clears each flag at the first member that breaks its
        /// pattern; a cleared flag never comes back. Rebuilding from the label also needs the
        /// parent-prefix pattern, so clearing one clears both. For example, in dimension D, root
        /// "[D].[A]" named "A" with child "[D].[A].[B]" named "B" keeps ID brackets, parent
        /// extension and label rebuild, but not name brackets.
        /// </summary>
        private void CheckMemberCompression(ref bool AllMembersIdsHaveBrackets, ref bool AllMembersNamesHaveBrackets, ref bool AllMembersExtendParentId, ref bool AllMembersExtendParentIdFromLabel, Member m, Dimension d)
        {
            // Brackets and parent extensions for id's are optimized by not saving them. They are recomputed on loading
            if (AllMembersIdsHaveBrackets)
                if (!m.ID.StartsWith("[") || !m.ID.EndsWith("]"))
                    AllMembersIdsHaveBrackets = false;
            if (AllMembersNamesHaveBrackets)
                if (!m.Name.StartsWith("[") || !m.Name.EndsWith("]"))
                    AllMembersNamesHaveBrackets = false;
            if (AllMembersExtendParentId)
                if (m.Parent != null)
                {
                    if (!m.ID.StartsWith(m.Parent.ID + "."))
                    {
                        AllMembersExtendParentId = false;
                        AllMembersExtendParentIdFromLabel = false;
                    }
                    else if (AllMembersExtendParentIdFromLabel && m.Parent.ID + ".[" + m.Name + "]" != m.ID)
                        AllMembersExtendParentIdFromLabel = false;
                }
                else if (AllMembersExtendParentIdFromLabel && m.ID != "[" + d.Name + "].[" + m.Name + "]")
                    AllMembersExtendParentIdFromLabel = false;
            if (m.Children != null)
            {
                for (int i = 0; i < m.Children.Count; i++)
                {
                    Member mm = (Member)m.Children[i];
                    CheckMemberCompression(ref AllMembersIdsHaveBrackets, ref AllMembersNamesHaveBrackets, ref AllMembersExtendParentId, ref AllMembersExtendParentIdFromLabel, mm, d);
                }
            }
        }

        /// <summary>
        /// Writes each member as name, tab, stored ID and an optional tab plus shadowed ID, then
        /// recurses into its children. The caller's loop passes each child its first/last bits.
        /// </summary>
        private void SaveMemberNames(System.IO.Stream output, byte[] memberChildBits, System.IO.Stream memberType, Member m, ref int memberCount, bool AllMembersIdsHaveBrackets, bool AllMembersNamesHaveBrackets, bool AllMembersExtendParentId, bool AllMembersExtendParentIdFromLabel, byte memberChildBitValue, bool useUnicode)
        {
            string memId = m.ID;
            string memName = m.Name;
            // Without SupportNewLineChars, a newline or tab in a name would break the line and
            // field split on load, so such a name is rejected.
            if (!Features.Current.Contains(FeaturesEnum.SupportNewLineChars))
                if (memName.IndexOf("\n") != -1 || memName.IndexOf("\t") != -1)
                    throw new Exception("NEWS: The member name of the member with id '" + memId.Replace("\r\n", "").Replace("\t", "") + "' has enters or tabs in it. \n\nThis must be fixed this in order to view this cube.");
            // For example, "[D].[A].[B]" under "[D].[A]" is stored as "" when rebuilt from the
            // label. It is stored as "[B]" with parent extension alone, and as "B" when bracket
            // removal also applies.
            if (AllMembersExtendParentIdFromLabel)
                memId = "";
            else if (AllMembersExtendParentId && m.Parent != null)
                memId = memId.Substring(m.Parent.ID.Length + 1);
            // The length check skips the empty ID left by label rebuild, and Load uses the same
            // check.
            if (AllMembersIdsHaveBrackets && memId.Length > 0)
                memId = memId.Substring(1, memId.Length - 2);
            if (AllMembersNamesHaveBrackets)
                memName = memName.Substring(1, memName.Length - 2);

            string shadowMember;
            if (m is ShadowMember)
                shadowMember = "\t" + ((ShadowMember)m).ShadowedMemberId;
            else
                shadowMember = "";
            byte[] strBytes = StringToBytes(memName + "\t" + memId + shadowMember + "\n", useUnicode);
            output.Write(strBytes, 0, strBytes.Length);
            // The type entry and the child bits use the same memberCount as the line order, which
            // is how Load matches them to members.
            PutMemberType(m, memberType, memberCount);
            SetMemberBits(memberCount, memberChildBits, memberChildBitValue);
            memberCount++;
            if (m.Children != null)
            {
                for (int i = 0; i < m.Children.Count; i++)
                {
                    Member mm = (Member)m.Children[i];
                    byte newChildBitValue = (byte)((i == 0 ? FIRST_CHILD_MASK : 0) + (i == m.Children.Count - 1 ? LAST_CHILD_MASK : 0));
                    SaveMemberNames(output, memberChildBits, memberType, mm, ref memberCount, AllMembersIdsHaveBrackets, AllMembersNamesHaveBrackets, AllMembersExtendParentId, AllMembersExtendParentIdFromLabel, newChildBitValue, useUnicode);
                }
            }
        }

        /// <summary>
        /// Each member has two bits, four members per byte, lowest bits first. For example, member
        /// 5 uses bits 2-3 of byte 1.
        /// </summary>
        private byte GetMemberBits(int memberCount, byte[] memberChildBits)
        {
            int index = memberCount / 4;
            int memberChildBitsShift = 2 * (memberCount % 4);
            return (byte)((3 & (memberChildBits[index] >> memberChildBitsShift)));
        }

        /// <summary>
        /// Inverse of GetMemberBits: ORs the 2-bit value into the member's slot.
        /// </summary>
        private void SetMemberBits(int memberCount, byte[] memberChildBits, byte memberChildBitValue)
        {
            int index = memberCount / 4;
            int memberChildBitsShift = 2 * (memberCount % 4);
            memberChildBits[index] |= (byte)((3 & memberChildBitValue) << memberChildBitsShift);
        }

        /// <summary>
        /// Only MemoryRoot, LabelOnly and Shadow members get a type entry, and Standard is implied
        /// when there is none. Calculated members and any other type throw, so a dimension
        /// containing them cannot be saved.
        /// </summary>
        private void PutMemberType(Member m, System.IO.Stream memberType, int memberCount)
        {
            int memType = -1;
            switch (m.MemberType)
            {
                case MemberType.MemoryRoot:
                case MemberType.LabelOnly:
                case MemberType.Shadow:
                    memType = (int)m.MemberType;
                    break;
                case MemberType.Calculated:
                    throw new Exception("Calculated members cannot be serialized as part a full cube");
                case MemberType.Standard:
                    break;
                default:
                    throw new Exception("Member type is not registered");
            }
            if (memType != -1)
            {
                byte[] intMemItem = BitConverter.GetBytes(memberCount);
                memberType.Write(intMemItem, 0, intMemItem.Length);
                memberType.WriteByte((byte)memType);
            }
        }

        /// <summary>
        /// Standard, MemoryRoot and LabelOnly become plain Members that keep their type. Shadow
        /// becomes a ShadowMember, and every other type throws.
        /// </summary>
        private Member GetNewMember(MemberType type, string Id, string Name, string AditionalParam)
        {
            switch (type)
            {
                case MemberType.Standard:
                case MemberType.MemoryRoot:
                case MemberType.LabelOnly:
                    Member m = new Member(Id);
                    m.Name = Name;
                    m.MemberType = type;
                    return m;
                case MemberType.Shadow:
                    Member shadowedMember = new Member(AditionalParam);
                    ShadowMember sm = new ShadowMember(shadowedMember, AditionalParam);
                    sm.Name = Name;
                    return sm;
                case MemberType.Calculated:
                default:
                    throw new Exception("This type of member (" + ((int)type).ToString() + ")cannot be deserialized from a FullCube");
            }
        }

        /// <summary>
        /// Encoding.Unicode is UTF-16 little-endian and writes no byte-order mark, so reading and
        /// writing must use the same flag.
        /// </summary>
        private byte[] StringToBytes(string cad, bool unicode)
        {
            if (unicode)
                return Encoding.Unicode.GetBytes(cad);
            else
                return Encoding.UTF8.GetBytes(cad);
        }
        private string ByteToString(byte[] arr, bool unicode)
        {
            if (unicode)
                return Encoding.Unicode.GetString(arr);
            else
                return Encoding.UTF8.GetString(arr);
        }

        #endregion
    }
}
