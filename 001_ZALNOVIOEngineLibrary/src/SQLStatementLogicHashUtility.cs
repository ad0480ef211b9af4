using System;
using System.Text;

namespace ZALNOVIO.EngineLibrary
{
    public static class SQLStatementLogicHashUtility
    {
        /// <summary>
        /// Calculate() - single pass:
        ///  - sanitize logically equivalent
        ///  - return hash + sanitized text
        /// </summary>
        public static byte[] Calculate(string sqlText, out string sanitized, string extraSalt = null)         {
            // Both overloads must stay identical in hashing steps, or the same text with the same
            // salt would yield different hashes depending on which overload is called.
            using (var core = new SQLStatementLogicHashCore())
            {
                var baseHash = core.CalculateHash(sqlText, out sanitized);
                // A null, empty or whitespace-only salt returns the core hash unchanged, so
                // callers cannot tell a blank salt from no salt.
                if (string.IsNullOrWhiteSpace(extraSalt)) return baseHash;

                // Optional second-tier salt (caller can provide context like plan_handle or id)
                using (var sha1 = new System.Security.Cryptography.SHA1Managed())         {
                    // The salt is combined with the dashed hex form of the hash (for example
                    // "0A-1B-..|42"), not the raw bytes, so the hex format and separator are part
                    // of the stored hash value.
                    var combined = BitConverter.ToString(baseHash) + "|" + extraSalt;
                    // Encoding.Unicode makes this UTF-16; switching encodings changes every salted
                    // hash.
                    return sha1.ComputeHash(Encoding.Unicode.GetBytes(combined));
                }
            }
        }

        /// <summary>
        /// Existing API:
        ///  - returns the logic hash of the query text
        ///  - optionally applies an extra salt after hashing
        /// </summary>
        public static byte[] Calculate(string sqlText, string extraSalt = null)
        {
            using (var core = new SQLStatementLogicHashCore())
            {
                string sanitized;
                var baseHash = core.CalculateHash(sqlText, out sanitized);
                // Same salting rule as the overload above; keep the two in step.
                if (string.IsNullOrWhiteSpace(extraSalt)) return baseHash;

                using (var sha1 = new System.Security.Cryptography.SHA1Managed())
                {
                    var combined = BitConverter.ToString(baseHash) + "|" + extraSalt;
                    return sha1.ComputeHash(Encoding.Unicode.GetBytes(combined));
                }
            }
        }
    }
}
