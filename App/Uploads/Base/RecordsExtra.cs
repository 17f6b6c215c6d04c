using System;
using System.Collections.Generic;

namespace App.Uploads
{
    /// <summary>Block list entry.</summary>
    internal partial class BlockItem
    {
        /// <summary>Writes the base64 form of the block id.</summary>
        public void GetEncodedId(TextBuilder output) { output.SetBase64(GetId(), GetId().Length); }
    }

    /// <summary>Dropbox account record.</summary>
    internal partial class AccountInfo
    {
    }

    /// <summary>HDFS content summary.</summary>
    internal partial class ContentSummaryInfo
    {
        /// <summary>One storage type quota.</summary>
        internal sealed class TypeQuota
        {
            internal long Quota;
            internal string StorageType;
            internal long Consumed;
        }

        private readonly List<TypeQuota> typeQuotas = new List<TypeQuota>();

        /// <summary>Adds a storage type quota.</summary>
        public void AddTypeQuota(long quota, string storageType, long consumed) { typeQuotas.Add(new TypeQuota { Quota = quota, StorageType = storageType, Consumed = consumed }); }
    }
}
