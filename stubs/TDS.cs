// Stand-in for the maker's NorthernApex.RFID.EPCglobal.TDS library (EPC Tag Data Standard encodings),
// which no registry serves: only the members this project calls, written from their callers.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using NorthernApex.Utility;

namespace NorthernApex.RFID.EPCglobal.TDS
{
    public enum EPCFieldID { GS1_LicensePlate_PrefixReference, GS1_LicensePlate_LicensePlateReference }

    /// <summary>
    /// The Gen2 protocol-control (PC) word: bits 15..11 the EPC length in words, bit 8 the NSI toggle
    /// (set: bits 7..0 hold an ISO AFI), bits 7..0 the AFI.
    /// </summary>
    public class Functions
    {
        public const int NumBitsPerWord = 16;

        public static int WordsForNumBits(int NumBits) => (NumBits + NumBitsPerWord - 1) / NumBitsPerWord;

        public static ushort EncodeProtocolControl(int NumWords, bool NSIToggleBit, byte AFI)
            => (ushort)((NumWords << 11) | (NSIToggleBit ? 0x0100 : 0) | AFI);

        public static int GetNumWordsFromPC(ushort Gen2PC) => Gen2PC >> 11;

        public static bool GetNSIToggleBitFromPC(ushort Gen2PC) => (Gen2PC & 0x0100) != 0;

        public static byte GetAFIFromPC(ushort Gen2PC) => (byte)(Gen2PC & 0xFF);

        /// <summary>A serialized TID: allocation class E2 with the XTID bit set, at least 96 bits.</summary>
        public static bool VerifySerializedTID(ushort[] TID) => TID != null && TID.Length >= 6 && (TID[0] & 0xFF80) == 0xE280;
    }

    /// <summary>The EPC bank as the PC word and the EPC as 16-bit words, bit NumBits-1 first.</summary>
    public class EPCMemory : Functions
    {
        protected ushort mProtocolControl;
        protected ushort[] mData = new ushort[0];

        public ushort ProtocolControl => mProtocolControl;
        public int NumBits => mData.Length * NumBitsPerWord;
        public ushort[] GetEPCData() => (ushort[])mData.Clone();
        public ushort[] GetFullData() => new[] { mProtocolControl }.Concat(mData).ToArray();
        public string GetHexStringFull() => GetFullData().AsString("X4", "");

        /// <summary>Orders by length, then PC, then EPC words; Nothing sorts first.</summary>
        public static int Compare(EPCMemory v1, EPCMemory v2)
        {
            if (ReferenceEquals(v1, v2)) return 0;
            if (v1 == null) return -1;
            if (v2 == null) return 1;
            int r = v1.NumBits.CompareTo(v2.NumBits);
            if (r == 0) r = v1.mProtocolControl.CompareTo(v2.mProtocolControl);
            for (int i = 0; r == 0 && i < v1.mData.Length; i++) r = v1.mData[i].CompareTo(v2.mData[i]);
            return r;
        }

        public override bool Equals(object obj) => obj is EPCMemory other && Compare(this, other) == 0;
        public override int GetHashCode() => GetHexStringFull().GetHashCode();

        internal EPCMemory Copy()
        {
            EPCMemory copy = (EPCMemory)MemberwiseClone();
            copy.mData = (ushort[])mData.Clone();
            return copy;
        }
    }

    /// <summary>An EPC of no registered kind; its URI is the TDS raw form urn:epc:raw:N.xHEX.</summary>
    public class EPCEncoding : EPCMemory
    {
        protected EPCEncoding() { }

        internal EPCEncoding(ushort Gen2PC, ushort[] EPCData)
        {
            mProtocolControl = Gen2PC;
            mData = (ushort[])EPCData.Clone();
        }

        public virtual string GetEncodingString() => "urn:epc:raw:" + NumBits + ".x" + mData.AsString("X4", "");
        public override string ToString() => GetEncodingString();
    }

    public abstract class NonEPCTag : EPCEncoding { }

    /// <summary>Recognises, builds and parses one kind of tag that carries an ISO AFI.</summary>
    public abstract class NonEPCTagSubFactory
    {
        public abstract bool IsValidAFI(byte AFI);
        public abstract bool IsValidTagEncoding(string Uri);
        public abstract NonEPCTag Create(ushort Gen2PC, ushort[] EPCData);
        public abstract NonEPCTag Create(int NumBits, ushort Gen2PC, ushort[] EPCData);
        public abstract NonEPCTag ParseTagEncodingUri(string Uri);
    }

    public static class NonEPCTagFactory
    {
        private static readonly List<NonEPCTagSubFactory> SubFactories = new List<NonEPCTagSubFactory>();

        public static void Register(NonEPCTagSubFactory SubFactory)
        {
            lock (SubFactories)
                if (!SubFactories.Contains(SubFactory)) SubFactories.Add(SubFactory);
        }

        private static NonEPCTag FirstOf(Func<NonEPCTagSubFactory, NonEPCTag> Make)
        {
            lock (SubFactories)
                foreach (NonEPCTagSubFactory f in SubFactories)
                {
                    try
                    {
                        NonEPCTag tag = Make(f);
                        if (tag != null) return tag;
                    }
                    catch (Exception) { }
                }
            return null;
        }

        internal static NonEPCTag Create(ushort Gen2PC, ushort[] EPCData)
            => FirstOf(f => f.IsValidAFI(Functions.GetAFIFromPC(Gen2PC)) ? f.Create(EPCData.Length * Functions.NumBitsPerWord, Gen2PC, EPCData) : null);

        internal static NonEPCTag Parse(string Uri) => FirstOf(f => f.IsValidTagEncoding(Uri) ? f.ParseTagEncodingUri(Uri) : null);
    }

    public static class EPCEncodingFactory
    {
        /// <summary>
        /// Hex of the PC word and then the EPC words, with '.', ' ' or nothing between them. The PC's
        /// word count must match; a PC with the NSI toggle goes to the registered sub-factories.
        /// </summary>
        public static bool TryParseHex(string Hex, out EPCEncoding Tag)
        {
            Tag = null;
            ushort[] words = ParseWords(Hex?.Replace(".", "").Replace(" ", ""));
            if (words == null || words.Length < 2 || Functions.GetNumWordsFromPC(words[0]) != words.Length - 1)
                return false;
            ushort[] epc = words.GetSubset(1, words.Length - 1);
            Tag = (Functions.GetNSIToggleBitFromPC(words[0]) ? NonEPCTagFactory.Create(words[0], epc) : null)
                  ?? new EPCEncoding(words[0], epc);
            return true;
        }

        /// <summary>A URI that a registered sub-factory takes, or urn:epc:raw:N.xHEX.</summary>
        public static bool TryParseRawUri(string Uri, out EPCEncoding Tag)
        {
            Tag = string.IsNullOrEmpty(Uri) ? null : NonEPCTagFactory.Parse(Uri);
            Match m = Regex.Match(Uri ?? "", "^urn:epc:raw:([0-9]+)\\.x([0-9A-Fa-f]+)$");
            ushort[] words = m.Success ? ParseWords(m.Groups[2].Value) : null;
            if (Tag == null && words != null && words.Length * Functions.NumBitsPerWord == int.Parse(m.Groups[1].Value))
                Tag = new EPCEncoding(Functions.EncodeProtocolControl(words.Length, false, 0), words);
            return Tag != null;
        }

        /// <summary>A copy of the same kind.</summary>
        public static EPCEncoding Create(EPCMemory Tag) => (EPCEncoding)Tag?.Copy();

        private static ushort[] ParseWords(string Hex)
        {
            if (string.IsNullOrEmpty(Hex) || Hex.Length % 4 != 0 || !Regex.IsMatch(Hex, "^[0-9A-Fa-f]+$"))
                return null;
            return Enumerable.Range(0, Hex.Length / 4)
                             .Select(i => ushort.Parse(Hex.Substring(i * 4, 4), NumberStyles.HexNumber)).ToArray();
        }
    }

    public class EPCFieldInvalidException : Exception
    {
        public EPCFieldInvalidException(string EncodingScheme, object Field, object Value, string Reason = null)
            : base($"{EncodingScheme}: {Field} '{Show(Value)}' is invalid{(Reason == null ? "" : " (" + Reason + ")")}") { }

        internal static string Show(object Value) => Value is byte[] b ? BitConverter.ToString(b) : Convert.ToString(Value);
    }

    public class EPCFieldOutOfRangeException : Exception
    {
        public EPCFieldOutOfRangeException(string EncodingScheme, object Field, object Value, object Min, object Max)
            : base($"{EncodingScheme}: {Field} '{EPCFieldInvalidException.Show(Value)}' is outside {Min} to {Max}") { }
    }

    public class EPCUriInvalidException : Exception
    {
        public EPCUriInvalidException(string EncodingScheme, string Uri) : base($"{EncodingScheme}: '{Uri}' is no valid URI") { }
    }
}
