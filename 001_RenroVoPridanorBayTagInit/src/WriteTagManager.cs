using System;
using System.Collections.Generic;
using NorthernApex.Logger;

namespace RenroVo.Pridanor.BayTagInit
{
    /// <summary>
    /// The WriteTagManager class represents all of the tags that are currently known
    /// </summary>
    public class WriteTagManager : SortedDictionary<string, WriteTagRecord>
    {
        /// <summary>
        /// Updates or Inserts this tag in our dictionary of tag records as required.
        /// </summary>
        /// <param name="TagRec">The new tag state.</param>
        public void UpsertTagRecord(WriteTagRecord TagRec)
        {
            try
            {
                // Records are keyed by TID string; an existing record keeps its first-seen time
                // and encodings, and only its status and last-seen time change.
                if (ContainsKey(TagRec.TIDAsString))
                    this[TagRec.TIDAsString].Update (TagRec.Status);
                else
                    this.Add(TagRec.TIDAsString, TagRec);
            }
            catch (Exception ex)
            {
                // Failures are logged and swallowed, so a caller cannot tell whether the upsert
                // happened; a record with no TID gives a null key, which the dictionary rejects.
                AppLogger.LogMsg(LogLevel.Error, "UpsertTagRecord: {0}", ex.Message);
            }
        }
    }
}
