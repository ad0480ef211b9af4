using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using ZALNOVIO.Library.ADORepository;
using System.Threading;
using ZALNOVIO.Library.Models;
using GALRINOR.Library.Common;

namespace ZALNOVIO.EngineLibrary.SearchCache
{
    public static class Parser
    {
        static int totalQueries = 0;
        static int totalWords = 0;
        /// <summary>
        /// Counts work items queued and not yet finished; CacheAllEntities reads it both to
        /// throttle dispatch and to wait for completion.
        /// </summary>
        static int outstandingDispatched = 0;
        static int exceptions = 0;
        static object lockObject = new System.Object();

        private static List<string> exclusionWords = null;
        private static List<string> Exclusions
        {
            get
            {
                if (exclusionWords == null)
                {
                    // Excluded words are matched against the lower-cased words of the stripped
                    // text, so "AND" in upper case is excluded too.
                    exclusionWords = "as,and,or".Split(new char[] { ',' }).ToList();
                }
                return exclusionWords;
            }
        }

        public static void CacheSingleEntity(string cacheTypeFixedName, int entityId, string text)
        {
            CacheSingleEntity(SearchCacheTypeRepository.GetSearchCacheTypeByName(cacheTypeFixedName).Id, entityId, text);
        }

        /// <summary>
        /// Re-cache the specified item.  Existing cache association(s) will be removed and new cache terms built.
        /// This method is used when search terms can change over time; command text, desired notes, etc.
        /// </summary>
        /// <param name="cacheTypeFixedName">Fixed names of the listed search cache types.</param>
        /// <param name="entityId">Entity to re-cache.</param>
        /// <param name="text">Notable content.  Typically obtained from SQLServerNotableQuery.SQLText</param>
        public static void ReCacheSingleEntity(string cacheTypeFixedName, int entityId, string text)
        {
            var searchCacheType = SearchCacheTypeRepository.GetSearchCacheTypeByName(cacheTypeFixedName);

            // The old associations are cleared before caching; without that, new weights would
            // merge into stale ones.
            SearchCacheAssociationRepository.ClearSearchCacheEntityAssociation(searchCacheType.Id, entityId);

            CacheSingleEntity(searchCacheType.Id, entityId, text);
        }

        public static void CacheSingleEntity(int cacheTypeId, int entityId, string text)
        {
            try
            {                
                text = StripFormatting(text);

                var splitWords = Tokenize(text);

                // Tokenize returns null on failure, in which case nothing is written but the query
                // still counts toward totalQueries.
                if (splitWords != null)
                {
                    var weightedList = CreateWeightedList(splitWords, 1);

                    // Tokens are merged before the associations that refer to them.
                    SearchCacheTokenRepository.MergeSearchCacheTokens(splitWords);

                    SearchCacheAssociationRepository.MergeSearchCacheAssociationEntity(cacheTypeId, entityId, weightedList);

                    lock (lockObject)
                    {
                        totalWords += weightedList.Count();
                    }
                }

                lock (lockObject)
                {
                    totalQueries++;
                }
            }
            catch
            {
                Interlocked.Increment(ref exceptions);
            }
        }

        public static void RebuildWorkerThread(object threadContext)
        {
            var pwi = (ParallelWorkItem)threadContext;
            CacheSingleEntity(pwi.CacheTypeId, pwi.Id, pwi.Text);
            lock (lockObject)
            {
                // Decremented only after caching finishes, so the throttle and the completion wait
                // both cover work still in progress.
                outstandingDispatched--;
                Console.WriteLine("Queries: {0}, Tokens: {1}: Workers:{2}, Exceptions: {3}", totalQueries.ToString("N0"), totalWords.ToString("N0"), outstandingDispatched.ToString("N0"), exceptions.ToString("N0"));
            }
        }

        public static void CacheAllEntities(string cacheTypeFixedName)
        {
            var searchCacheType = SearchCacheTypeRepository.GetSearchCacheTypeByName(cacheTypeFixedName);

            // This clears the whole cache type first, so searches return partial results until the
            // rebuild finishes.
            SearchCacheTypeRepository.ClearSearchCache(cacheTypeFixedName);

            using (var connection = new System.Data.SqlClient.SqlConnection(RepositoryHelper.MetaConnectionString.ToString()))
            {
                connection.Open();

                try
                {
                    using (var command = new System.Data.SqlClient.SqlCommand("SELECT Id, SQLText FROM SQLServerNotableQuery ORDER BY Id ASC", connection))
                    {
                        using (var dataReader = command.ExecuteReader())
                        {
                            var idOrdinal = dataReader.GetOrdinal("Id");
                            var textOrdinal = dataReader.GetOrdinal("SQLText");

                            while (dataReader.Read())
                            {
                                // don't blow out the memory footprint.
                                while (outstandingDispatched >= 50)
                                {
                                    System.Threading.Thread.Sleep(100);
                                }

                                lock (lockObject)
                                {
                                    outstandingDispatched++;
                                }

                                System.Threading.ThreadPool.QueueUserWorkItem(new WaitCallback(RebuildWorkerThread), new ParallelWorkItem() { CacheTypeId = searchCacheType.Id, Id = (int)dataReader[idOrdinal], Text = dataReader[textOrdinal].ToString() });
                            }
                        }
                    }
                    // The connection is closed before waiting so it is not held open while the
                    // workers finish.
                    connection.Close();

                    Console.WriteLine("Waiting on completion...");

                    // A worker that throws outside CacheSingleEntity never decrements the counter,
                    // and this loop then never ends.
                    while (outstandingDispatched > 0)
                    {
                        System.Threading.Thread.Sleep(100);
                    }
                }
                catch
                {
                    Interlocked.Increment(ref exceptions);
                    throw;
                }
            }
        }

        /// <summary>
        /// Strip out comments, strip out pre-fixed periods, remove all other non-word/space elements
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        public static string StripFormatting(string text)
        {            
            // strip out comments
            text = new Regex(@"/\*((?!\*/).)*\*/", RegexOptions.Singleline).Replace(text, " ");

            // A line comment ends at its newline or at the end of the text.
            text = new Regex(@"--(.*?)(\r?\n|$)").Replace(text, " ");

            // remove all single quote string constants, each one on its own
            text = new Regex(@"'.*?'").Replace(text, " ");

            // remove everything that we dont want
            text = new Regex("[^a-zA-Z _@]").Replace(text, " ");

            // strip multiple whitespace.
            text = new Regex(@"\s+").Replace(text, " ");
                        
            // no leading/trailing
            return text.Trim();
        }


        /// <summary>
        /// "GetUserName" becomes "Get User Name" and "SQLServer" becomes "SQL Server"; underscores
        /// are turned into spaces.
        /// </summary>
        public static string SplitCamelCase(string text)
        {
        return 
            // Collapse whitespace
            Regex.Replace(
            // Handle normal case differences
             Regex.Replace(
            // Handle consecutive capitals
             Regex.Replace(text, @"(\P{Ll})(\P{Ll}\p{Ll})", "$1 $2")
            , @"(\p{Ll})(\P{Ll})", "$1 $2")
            , @"\s+", " ").Trim(new char[] { '_' })
            .Replace('_', ' ')
            .Replace("  ", " ");
        }
        
        /// <summary>
        /// Split text into words using C# built-in split calls.
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        public static List<string> Tokenize(string text)
        {
            try
            {
                // After StripFormatting the words are separated by single spaces, so splitting on
                // a space alone leaves no empty entries except for empty text.
                var splitWords = text.Split(new Char[] { ' ' })
                    .Where(res => !Exclusions.Any(e => e == res.ToLower()))
                    .ToList();

                var bonusWords = new List<string>();

                foreach (var word in splitWords)
                {
                    var bonus = SplitCamelCase(word).Split(new Char[] { ' ' });

                    // split into sub words, weight at 1 each, and add to the master list.
                    if (bonus.Count() > 1)
                    {
                        foreach (var bonusword in bonus)
                        {
                            if (bonusword.Length > 1)
                            {
                                // Bonus words are lower-cased, but the original words keep their
                                // case until CreateWeightedList groups them.
                                bonusWords.Add(bonusword.ToLower());
                            }
                        }
                    }
                }

                splitWords.AddRange(bonusWords);

                // Single-character tokens are dropped here, after the bonus words have been added.
                return splitWords
                    .Where(w => w.Length > 1)
                                    .ToList();
            }
            catch
            {
                Interlocked.Increment(ref exceptions);
            }
            return null;
        }


        /// <summary>
        /// Create weighted list that can be committed to the database via Merge operations.
        /// </summary>
        /// <param name="tokens"></param>
        /// <returns></returns>
        private static List<SearchCacheItem> CreateWeightedList(List<string> tokens, int weightMultiplier)
        {
            // Grouping is case-insensitive, so "Name" and "name" add to one weight; with a
            // multiplier of 1, three occurrences give a weight of 3.
            var weightedListAnon =
                            (from w in tokens
                             group w by w.ToLower() into g
                             select new
                             {
                                 Word = g.Key,
                                 Weight = g.Count() * weightMultiplier
                             }).ToList();

            var listWordsWeights = new List<SearchCacheItem>();

            foreach (var anon in weightedListAnon)
            {
                listWordsWeights.Add(new SearchCacheItem(anon.Word, anon.Weight));
            }

            return listWordsWeights;
        }
    }
}
