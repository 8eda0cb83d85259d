// Stand-in for the maker's NorthernApex.RFID.ThingMagic and NorthernApex.FTDI libraries, which drive
// an M6e Micro RFID reader on an FTDI USB link. It is a plain stand-in reader, not a driver: the
// environment variable RFID_STANDIN_SERIAL gives the reader's serial number (no variable: no reader),
// and RFID_STANDIN_FIELD a text file of the tags in its field, one line each: the PC and EPC words in
// hex, a space, then the TID words in hex ('.' may part words). The file is read afresh at each read,
// and a write saves it. Word 0 of the EPC bank is the PC here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using NorthernApex.FTDI;
using NorthernApex.Logger;
using NorthernApex.RFID.EPCglobal.TDS;
using NorthernApex.RFID.ThingMagic.C1G2;
using NorthernApex.Utility;

namespace NorthernApex.FTDI
{
    public class FTDI
    {
        public enum Data_Bits { BITS_8 = 8 }
        public enum Parity { NONE }
        public enum Stop_Bits { STOP_BITS_1 }
        public enum StatusCode { FT_OK, FT_DEVICE_NOT_FOUND }

        public class DeviceInfo
        {
            public uint ID;
            public string SerialNumber;
        }
    }

    /// <summary>The USB vendor and product ID of each reader.</summary>
    public enum RfidProduct : uint { M6E_MICRO = 0x0403A629 }

    public static class FTDIUSBPort
    {
        internal static string StandInSerial => Environment.GetEnvironmentVariable("RFID_STANDIN_SERIAL");

        public static bool GetDeviceList(ref List<FTDI.DeviceInfo> Devices, ref FTDI.StatusCode Status)
        {
            Devices = new List<FTDI.DeviceInfo>();
            if (!string.IsNullOrEmpty(StandInSerial))
                Devices.Add(new FTDI.DeviceInfo { ID = (uint)RfidProduct.M6E_MICRO, SerialNumber = StandInSerial });
            Status = FTDI.StatusCode.FT_OK;
            return true;
        }

        public static bool FindByID(RfidProduct Product, out FTDI.DeviceInfo Device)
        {
            List<FTDI.DeviceInfo> devices = null;
            FTDI.StatusCode status = FTDI.StatusCode.FT_OK;
            GetDeviceList(ref devices, ref status);
            Device = devices.FirstOrDefault(d => d.ID == (uint)Product);
            return Device != null;
        }
    }

    public class FTDIUSBConnection
    {
        public string SerialNumber { get; }

        public FTDIUSBConnection(string SerialNumber, int BaudRate, FTDI.Data_Bits DataBits, FTDI.Parity Parity, FTDI.Stop_Bits StopBits)
        {
            this.SerialNumber = SerialNumber;
        }
    }
}

namespace NorthernApex.RFID.ThingMagic
{
    public enum Antennas : byte { Port1 = 1, CrossedDipole1 = 1 }
    public enum RegionCodes : byte { NA = 1 }
    public enum ISO180006BAnd6CProtocol : ushort { GEN2 = 5 }
    public enum ReaderConfigCode : byte { ExtendedEPC = 2, RSSIIndBm = 0x0D }
    public enum ProtocolValue : byte { GEN2 = 5 }
    public enum AntennaSelection : byte { Multiple = 4 }
    [Flags] public enum MetaDataFlags : ushort { NONE = 0, RSSI = 2, DATA = 0x80 }
    [Flags] public enum RfidStatusCode : ushort { COMMAND_SUCCESSFUL = 0, NO_TAG_FOUND = 0x0400, ERROR_FLAG = 0x8000 }

    public class ReaderInformation { }

    public class MercuryComm
    {
        private string mSerialNumber;
        private List<RFIDTag> mBuffer = new List<RFIDTag>();

        public bool IsConnected => mSerialNumber != null;
        public double MinTxPower_dBm => 5.0;
        public double MaxTxPower_dBm => 30.0;
        public string ReaderSerialNumber => mSerialNumber;
        public ReaderInformation ReaderInfo { get; } = new ReaderInformation();
        public RfidStatusCode LastStatusCode { get; private set; }

        public void Connect(FTDIUSBConnection Connection) => Connect(Connection.SerialNumber);
        public void Connect(string PortName, int BaudRate) => Connect(PortName);

        /// <summary>Connects when the name is the stand-in reader's serial number.</summary>
        public void Connect(string PortName)
        {
            mSerialNumber = !string.IsNullOrEmpty(PortName) && PortName == FTDIUSBPort.StandInSerial ? PortName : null;
        }

        public void Disconnect() => mSerialNumber = null;

        /// <summary>The reader answers while it is connected and still plugged in.</summary>
        private bool Answer()
        {
            bool present = IsConnected && mSerialNumber == FTDIUSBPort.StandInSerial;
            LastStatusCode = present ? RfidStatusCode.COMMAND_SUCCESSFUL : RfidStatusCode.ERROR_FLAG;
            return present;
        }

        /// <summary>
        /// These setting calls ignore their arguments and only report whether the reader answers,
        /// whereas a real reader applies each setting.
        /// </summary>
        public bool SetBaudRate(int BaudRate) => Answer();
        public bool GetBootLoaderVersion() => Answer();
        public bool GetValidRegion(out RegionCodes Region) { Region = RegionCodes.NA; return Answer(); }
        public bool SetCurrentRegion(RegionCodes Region) => Answer();
        public bool SetCurrentTagProtocol(ISO180006BAnd6CProtocol Protocol) => Answer();
        public bool SetReaderConfiguration(ReaderConfigCode Code, byte Value) => Answer();
        public bool SetSingleTagAntennaPort(Antennas TxPort, Antennas RxPort) => Answer();
        public bool SetProtocolConfiguration(ProtocolValue Protocol, byte Parameter, byte? Option, byte? Value) => Answer();

        public bool GetCurrentTemperature(ref byte DegreesC)
        {
            // This always reports 35 °C, whereas a real reader reports its measured temperature.
            DegreesC = 35;
            return Answer();
        }

        public bool SetReadTxPower(ushort Power_cdBm) => SetTxPower("read", Power_cdBm);
        public bool SetWriteTxPower(ushort Power_cdBm) => SetTxPower("write", Power_cdBm);

        private bool SetTxPower(string Which, ushort Power_cdBm)
        {
            AppLogger.LogMsg(LogLevel.Trace, "Stand-in reader {0}: {1} Tx power {2} cdBm", mSerialNumber, Which, Power_cdBm);
            return Answer() && Power_cdBm >= MinTxPower_dBm * 100 && Power_cdBm <= MaxTxPower_dBm * 100;
        }

        public bool ClearTagBuffer()
        {
            mBuffer.Clear();
            return Answer();
        }

        public bool ReadTagMultiple(ushort Timeout_ms, out byte TagCount)
            => ReadTagMultipleWithData(AntennaSelection.Multiple, MemoryBank.TID, 0, 0, Timeout_ms, out TagCount);

        /// <summary>Puts every tag of the field into the buffer, with its TID as the data.</summary>
        public bool ReadTagMultipleWithData(AntennaSelection Antennas, MemoryBank Bank, uint WordAddress, byte RetryCount, ushort Timeout_ms, out byte TagCount)
        {
            TagCount = 0;
            if (!Answer()) return false;
            // The antennas, bank, word address, retry count and timeout are all ignored, and each
            // tag's TID comes back as its data. A real reader reads the bank that was asked for.
            mBuffer = Field.Read().Select(t => new RFIDTag(t.Bank, t.TID)).ToList();
            TagCount = (byte)mBuffer.Count;
            if (TagCount > 0) return true;
            LastStatusCode = RfidStatusCode.ERROR_FLAG | RfidStatusCode.NO_TAG_FOUND;
            return false;
        }

        public bool GetTagsInBuffer(MetaDataFlags Flags, out List<RFIDTag> Tags)
        {
            Tags = mBuffer;
            mBuffer = new List<RFIDTag>();
            return Answer();
        }

        public bool GetNumberTagsInBuffer(out int Count)
        {
            Count = mBuffer.Count;
            return Answer();
        }

        /// <summary>Writes the words from WordAddress into the one tag the filter selects.</summary>
        public bool C1G2WriteMemoryBank(uint AccessPassword, MemoryBank Bank, uint WordAddress, SelectFilter Filter, ushort[] Data, ushort Timeout_ms)
        {
            if (!Answer()) return false;
            List<Field> tags = Field.Read();
            List<Field> selected = tags.Where(t => Filter.Selects(t.TID)).ToList();
            if (Bank != MemoryBank.EPC || selected.Count != 1)
            {
                LastStatusCode = RfidStatusCode.ERROR_FLAG | RfidStatusCode.NO_TAG_FOUND;
                return false;
            }
            List<ushort> bank = selected[0].Bank.ToList();
            for (int i = 0; i < Data.Length; i++)
            {
                if (WordAddress + i < bank.Count) bank[(int)WordAddress + i] = Data[i];
                else bank.Add(Data[i]);
            }
            int length = 1 + Functions.GetNumWordsFromPC(bank[0]);
            while (bank.Count < length) bank.Add(0);
            selected[0].Bank = bank.Take(length).ToArray();
            Field.Save(tags);
            return true;
        }

        /// <summary>One tag of the field file.</summary>
        private class Field
        {
            public ushort[] Bank;
            public ushort[] TID;

            private static string FileName => Environment.GetEnvironmentVariable("RFID_STANDIN_FIELD");

            public static List<Field> Read()
            {
                if (string.IsNullOrEmpty(FileName) || !File.Exists(FileName)) return new List<Field>();
                return File.ReadAllLines(FileName)
                           .Select(l => l.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries))
                           .Where(p => p.Length == 2)
                           .Select(p => new Field { Bank = Words(p[0]), TID = Words(p[1]) }).ToList();
            }

            public static void Save(List<Field> Tags)
                => File.WriteAllLines(FileName, Tags.Select(t => t.Bank.AsString("X4", "") + " " + t.TID.AsString("X4", "")));

            private static ushort[] Words(string Hex)
            {
                Hex = Hex.Replace(".", "");
                return Enumerable.Range(0, Hex.Length / 4).Select(i => Convert.ToUInt16(Hex.Substring(i * 4, 4), 16)).ToArray();
            }
        }
    }
}

namespace NorthernApex.RFID.ThingMagic.C1G2
{
    public enum MemoryBank : byte { EPC = 1, TID = 2 }
    public enum SelectContents : byte { TID = 2 }
    public enum Session : byte { S1 = 1 }
    public enum Target : byte { A = 0 }
    public enum AccessStatus : byte { }
    public enum ErrorCodes : ushort { }
    public enum WriteResult : byte { }

    /// <summary>Selects the tags whose bank bits from BitPointer on equal the mask (or differ, inverted).</summary>
    public class SelectFilter
    {
        private readonly bool mInvert;
        private readonly uint mBitPointer;
        private readonly ushort mBitLength;
        private readonly byte[] mMask;

        /// <summary>
        /// Contents and ExtendedAddress are ignored, and Selects tests whatever words it is given
        /// (the write passes each TID). A real Gen2 select applies the mask to the bank that
        /// Contents names.
        /// </summary>
        public SelectFilter(SelectContents Contents, bool Invert, bool ExtendedAddress, uint BitPointer, ushort BitLength, byte[] Mask)
        {
            mInvert = Invert;
            mBitPointer = BitPointer;
            mBitLength = BitLength;
            mMask = Mask;
        }

        internal bool Selects(ushort[] Words)
        {
            ByteWriter writer = new ByteWriter();
            writer.Write(Words);
            byte[] bytes = writer.Data;
            bool equal = bytes.Length * 8 >= mBitPointer + mBitLength;
            for (int i = 0; equal && i < mBitLength; i++)
            {
                long b = mBitPointer + i;
                equal = ((bytes[b / 8] >> (7 - (int)(b % 8))) & 1) == ((mMask[i / 8] >> (7 - i % 8)) & 1);
            }
            return equal != mInvert;
        }
    }

    public class RFIDTag
    {
        public EPCEncoding EPCData { get; }
        public ushort[] TagData { get; }
        public string EPCHexString => EPCData.GetEPCData().AsString("X4", "");
        public string TagDataHexString => TagData.AsString("X4", "");
        public string FullEPCHexString => EPCData.GetHexStringFull();

        internal RFIDTag(ushort[] Bank, ushort[] TID)
        {
            EPCEncodingFactory.TryParseHex(Bank.AsString("X4", ""), out EPCEncoding epc);
            EPCData = epc;
            TagData = TID;
        }
    }
}
