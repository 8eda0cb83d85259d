using NorthernApex.RFID.EPCglobal.TDS;
using NorthernApex.Utility;
using System;
using System.Linq;
namespace RenroVo.Pridanor.BayTagInit
{
    /// <summary>
    /// A class that represents a tag 
    /// </summary>
    public class WriteTagRecord
    {
        /// <summary>
        /// Same 2500 ms expiry window as TagRecord; IsExpired compares against it.
        /// </summary>
        private const int cTagTimeoutMs = 2500;

        /// <summary>
        /// The TagStatus enum represents the state of the tag.
        /// </summary>
        public enum TagStatus { None = 0, Read = 1, WriteError = 2, WriteSuccess, Verified, AlreadyEncodedTag, Visibility, Expired};

        /// <summary>
        /// The TagError enum represents the table-specific actions that will be required to process this tag
        /// </summary>
        public enum TagError { None = 0, Success = 1, NewTagError, MultiTagError, AlreadyVerified,};

        /// <summary>The tag's status.</summary>
        private TagStatus theStatus;

        /// <summary>
        /// Get/set the tag's status.
        /// </summary>
        public TagStatus Status { get => theStatus; set => theStatus = value; }

        /// <summary>
        /// Kept separately from Status; IsSuccess needs both to agree.
        /// </summary>
        private TagError theErrorCode;
        public TagError ErrorCode { get => theErrorCode; set => theErrorCode = value; }

        /// <summary>
        /// Sets the time that this tag was first seen.
        /// </summary>
        private DateTime theFirstSeen;

        /// <summary>
        /// Gets/sets the time this tag was first seen.
        /// </summary>
        public DateTime FirstSeen { get => theFirstSeen; private set => theFirstSeen = value; }

        /// <summary>
        /// The time that the tag was last seen.
        /// </summary>
        private DateTime theLastSeen;

        /// <summary>
        /// Gets/sets the time this tag was last seen.
        /// </summary>
        public DateTime LastSeen {  get => theLastSeen;  set => theLastSeen = value; }

        /// <summary>
        /// Stores the message from the last error that was encountered while attempting to write this
        /// tag.
        /// </summary>
        private string theLastError;

        /// <summary>
        /// Gets/sets the message from the last error that was encountered while attempting to write this
        /// tag.
        /// </summary>
        public string LastError { get => theLastError; set => theLastError = value; }

        private EPCEncoding theOriginalTag;
        public EPCEncoding OriginalTag { get => theOriginalTag; }

        private ushort[] theTID;
        public string TIDAsString
        {
            get
            {
                // Null and empty TIDs both give null, which callers using it as a dictionary key
                // must handle.
                if (theTID == null || theTID.Length == 0)
                    return null;
                // Each word is written as four hex digits with no separator, as RFIDTag.TagDataHexString
                // writes it.
                return theTID.AsString("X4", "");
            }
        }

        public byte[] TIDAsBytes
        {
            get
            {
                // An empty TID array still goes through the writer here, unlike TIDAsString, which
                // returns null for it.
                if (theTID == null)
                    return null;
                ByteWriter b = new ByteWriter();
                b.Write(theTID);
                return b.Data;
            }
        }

        private EPCEncoding theNewTag;

        /// <summary>
        /// Empty constructor for a tag reocrd
        /// </summary>
        public WriteTagRecord()
        {
            theOriginalTag = null;
            theNewTag = null;
            FirstSeen = DateTime.Now;
            LastSeen = DateTime.Now;
            Status = TagStatus.None;
        }

        /// <summary>
        /// This constructor sets only the error fields, so the timestamps stay at DateTime.MinValue
        /// and IsExpired is true right away.
        /// </summary>
        public WriteTagRecord (string ErrMsg, TagError ErrorCode)
        {
            this.ErrorCode = ErrorCode;
            this.LastError = ErrMsg;
        }

        /// <summary>
        /// Overloaded constructor to set up a tag record based on an EPC tag.
        /// </summary>
        /// <param name="OriginalTag">Refers to an EPC tag encoding. </param>
        /// <param name="TagTID">The TID value.</param>
        public WriteTagRecord(EPCEncoding OriginalTag, ushort[] TagTID)
        {
            this.theOriginalTag = EPCEncodingFactory.Create(OriginalTag);
            // The TID array is cloned so that later changes to the caller's buffer do not change
            // this record's key.
            theTID = TagTID.Clone<ushort>();
            theNewTag = null;
            FirstSeen = DateTime.Now;
            LastSeen = DateTime.Now;
            // A record with no new encoding starts as AlreadyEncodedTag rather than Read.
            Status = TagStatus.AlreadyEncodedTag;
        }


        /// <summary>
        /// Constructor instantiates an instance of the tag class to represent a new tag
        /// </summary>
        /// <param name="OriginalTag">The values to store in this tag instance</param>
        /// <param name="TagTID">The TID of the tag</param>
        /// <param name="NewTag">The new values to use for this tag.</param>
        public WriteTagRecord(EPCEncoding OriginalTag, ushort[] TagTID, EPCEncoding NewTag)
        {
            this.theOriginalTag = EPCEncodingFactory.Create (OriginalTag);
            theTID = TagTID.Clone<ushort>();
            this.theNewTag = EPCEncodingFactory.Create (NewTag);
            FirstSeen = DateTime.Now;
            LastSeen = DateTime.Now;
            Status = TagStatus.Read;
        }

        /// <summary>
        /// Updates the tag state when it is found again.
        /// </summary>
        /// <param name="NewStatus">The new status to which this tag should be updated.</param>
        public void Update(TagStatus NewStatus)
        {
            LastSeen = DateTime.Now;
            Status = NewStatus;
        }

        /// <summary>
        /// True only when the tag is Verified and its error code is Success; either one alone is
        /// not enough.
        /// </summary>
        public bool IsSuccess => Status == TagStatus.Verified && ErrorCode == TagError.Success;

        /// <summary>
        /// Returns True only if this tag is old and has not been seen recently.
        /// </summary>
        public bool IsExpired
        {
            get
            {
                return DateTime.Now.Subtract(LastSeen).TotalMilliseconds > cTagTimeoutMs;
            }
        }

        public EPCEncoding NewTag => theNewTag;
    }
}
