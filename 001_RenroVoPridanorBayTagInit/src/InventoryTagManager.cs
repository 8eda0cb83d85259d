/*
 * Stores tag records in ordinal key order by tag id; a repeated id updates the stored record's
 * status rather than replacing it, and failures are logged, not thrown.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using NorthernApex.Logger;
using RenroVo.Pridanor.TagStructure;

namespace RenroVo.Pridanor.BayTagInit
{
    public class InventoryTagManager : SortedDictionary<string, TagRecord>
    {
        /// <summary>
        /// Ordinal comparison makes keys case-sensitive and culture-independent, so "A1" and "a1"
        /// are separate entries.
        /// </summary>
        public InventoryTagManager() : base(StringComparer.Ordinal) { }

        public void UpsertTagRecord(TagRecord TagRec)
        {
            try
            {
                if (this.ContainsKey(TagRec.TagId))
                {
                    // Only the incoming Status reaches the existing record; the new record's other
                    // fields are dropped.
                    this[TagRec.TagId].Update(TagRec.Status);
                }
                else
                {
                    this.Add(TagRec.TagId, TagRec);
                }
            }
            catch (Exception exp)
            {
                // A null record or null id lands here, so the caller never sees an exception.
                AppLogger.LogMsg(LogLevel.Error, "Upserting tag failed : {0}", new object[] { exp.Message });
            }
        }
    }
}
