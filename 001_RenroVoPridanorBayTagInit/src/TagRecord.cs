using System;
using NorthernApex.RFID.EPCglobal.TDS;

namespace RenroVo.Pridanor.BayTagInit
{
    /// <summary>
    /// A class that represents a tag 
    /// </summary>
    public class TagRecord
    {
        /// <summary>
        /// A tag not seen for more than 2500 ms counts as expired; IsExpired compares against this.
        /// </summary>
        private const int cTagTimeoutMs = 2500;

        /// <summary>
        /// The TagStatus enum represents the state of the tag.
        /// </summary>
        public enum TagStatus
        {
            /// <summary>
            /// The numeric values are explicit, so code that stores or compares them as integers
            /// stays stable if members are reordered.
            /// </summary>
            None = 0, Read = 1, WriteError = 2, WriteSuccess = 3, Expired = 4, WrongItemNumber = 5, Success = 6,
            Visibility = 7, RecodeLookupFailed = 8, WouldRequireConversion = 9,
        };

        /// <summary>The tag's status.</summary>
        private TagStatus theStatus;

        /// <summary>
        /// Get/set the tag's status.
        /// </summary>
        public TagStatus Status { get => theStatus;
            set => theStatus = value;
        }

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
        public DateTime LastSeen { get => theLastSeen;
            set => theLastSeen = value;
        }

        /// <summary>
        /// Stores the message from the last error that was encountered while attempting to write this
        /// tag.
        /// </summary>
        private string theLastError;

        /// <summary>
        /// Gets/sets the message from the last error that was encountered while attempting to write this
        /// tag.
        /// </summary>
        public string LastError { get => theLastError; 
            set => theLastError = value; 
        }

        /// <summary>
        /// The hexadecimal string value representing this tag's TID.
        /// </summary>
        private string theTagId;

        /// <summary>
        /// Gets/sets the hexadecimal string value representing this tag's TID.
        /// </summary>
        public string TagId { get => theTagId; private set => theTagId = value; }

        /// <summary>
        /// The tag values that were originally stored in the tag.
        /// </summary>
        private EPCEncoding theOriginalTag;

        /// <summary>
        /// Gets/sets the tag values that were originally stored in the tag.
        /// </summary>
        public EPCEncoding OriginalTag { get => theOriginalTag; private set => theOriginalTag = value; }

        private EPCEncoding theNewTag;
        public EPCEncoding NewTag { get => theNewTag; private set => theNewTag = value; }

        /// <summary>
        /// Returns 0 when there is no original tag, so NumWordsToWrite then falls back to 3.
        /// </summary>
        public int Numbits
        {
            get
            {
                if (OriginalTag == null)
                    return 0;
                return OriginalTag.NumBits;
            }
        }

        public int NumWordsToWrite
        {
            get
            {
                // Only a 128-bit encoding writes 5 words; every other size, including 0, writes 3.
                return Numbits == 128 ? 5 : 3;
            }
        }

        /// <summary>
        /// Constructor instantiates an instance of the tag class based on an existing tag.
        /// </summary>
        /// <param name="OriginalTag">The values to store in this tag instance.</param>
        public TagRecord(EPCEncoding OriginalTag)
        {
            // TagId is taken from the encoding passed in, before it is copied by the factory.
            TagId = OriginalTag.GetHexStringFull();
            this.OriginalTag = EPCEncodingFactory.Create(OriginalTag);
            NewTag = null;
            FirstSeen = DateTime.Now;
            LastSeen = DateTime.Now;
            // A record built from just the existing tag starts as WrongItemNumber, not Read, since
            // it has no new encoding to write.
            Status = TagStatus.WrongItemNumber;
        }

        /// <summary>
        /// Constructor instantiates an instance of the tag class to represent a new tag
        /// </summary>
        /// <param name="OriginalTag">The values to store in this tag instance</param>
        /// <param name="NewTag">The new values to use for this tag.</param>
        public TagRecord(EPCEncoding OriginalTag, EPCEncoding NewTag)
        {
            TagId = OriginalTag.GetHexStringFull();
            this.OriginalTag = EPCEncodingFactory.Create(OriginalTag);
            this.NewTag = EPCEncodingFactory.Create(NewTag);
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
        /// Returns True only if this tag is old and has not been seen recently.
        /// </summary>
        public bool IsExpired
        {
            get
            {
                // Strictly greater than the timeout: a tag last seen exactly 2500 ms ago is still
                // current.
                return DateTime.Now.Subtract(LastSeen).TotalMilliseconds > cTagTimeoutMs;
            }
        }
    }
}
