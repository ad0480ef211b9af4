/*
 * Writes the search cache of the meta database: the type looked up by fixed name, the shared word
 * table, and each entity's word weights. Words are compared in lower case throughout, so
 * associations find tokens whatever case they were stored in. Each statement runs on its own
 * connection with no transaction around the loops, so a failure part-way leaves the earlier words
 * written. Tokens must be merged before associations, because an association insert only finds
 * words already in SearchCacheToken.
 */
using System.Collections.Generic;
using System.Linq;
using ZALNOVIO.Library.Models;

namespace ZALNOVIO.Library.ADORepository
{
    public static class SearchCacheTypeRepository
    {
        public static SearchCacheType GetSearchCacheTypeByName(string fixedName)
        {
            // Gives null when no type has the fixed name.
            return RepositoryHelper.Query("SELECT Id FROM SearchCacheType WHERE FixedName = @FixedName",
                r => new SearchCacheType { Id = System.Convert.ToInt32(r["Id"]) }, "@FixedName", fixedName).FirstOrDefault();
        }

        /// <summary>Removes every association cached for the type.</summary>
        public static void ClearSearchCache(string fixedName)
        {
            // Through the subquery this removes the associations of every entity of the type.
            RepositoryHelper.Execute("DELETE FROM SearchCacheAssociation WHERE SearchCacheTypeId IN (SELECT Id FROM SearchCacheType WHERE FixedName = @FixedName)", "@FixedName", fixedName);
        }
    }

    public static class SearchCacheTokenRepository
    {
        /// <summary>Adds each word that is not stored yet; words differing only in case are one token.</summary>
        public static void MergeSearchCacheTokens(List<string> words)
        {
            // Lower-casing before Distinct makes "Gamma" and "gamma" a single insert, and
            // LOWER(Word) in the check also matches a word stored in mixed case.
            foreach (var word in words.Select(w => w.ToLower()).Distinct())
            {
                RepositoryHelper.Execute("INSERT INTO SearchCacheToken (Word) SELECT @Word WHERE NOT EXISTS (SELECT 1 FROM SearchCacheToken WHERE LOWER(Word) = @Word)", "@Word", word);
            }
        }
    }

    public static class SearchCacheAssociationRepository
    {
        public static void ClearSearchCacheEntityAssociation(int cacheTypeId, int entityId)
        {
            RepositoryHelper.Execute("DELETE FROM SearchCacheAssociation WHERE SearchCacheTypeId = @TypeId AND EntityId = @EntityId", "@TypeId", cacheTypeId, "@EntityId", entityId);
        }

        /// <summary>Sets the weight of each word for the entity, adding the words it does not have yet.</summary>
        public static void MergeSearchCacheAssociationEntity(int cacheTypeId, int entityId, List<SearchCacheItem> items)
        {
            foreach (var item in items)
            {
                var args = new object[] { "@TypeId", cacheTypeId, "@EntityId", entityId, "@Word", item.Word, "@Weight", item.Weight };
                // The update sets the weight where the entity already has the token and the insert
                // adds the row only where it has not, so running the pair twice leaves one row
                // with the latest weight. A word with no token row matches nothing in either
                // statement and is skipped.
                RepositoryHelper.Execute("UPDATE SearchCacheAssociation SET Weight = @Weight WHERE SearchCacheTypeId = @TypeId AND EntityId = @EntityId"
                    + " AND SearchCacheTokenId IN (SELECT Id FROM SearchCacheToken WHERE LOWER(Word) = @Word)", args);
                RepositoryHelper.Execute("INSERT INTO SearchCacheAssociation (SearchCacheTypeId, EntityId, SearchCacheTokenId, Weight)"
                    + " SELECT @TypeId, @EntityId, t.Id, @Weight FROM SearchCacheToken t WHERE LOWER(t.Word) = @Word"
                    + " AND NOT EXISTS (SELECT 1 FROM SearchCacheAssociation a WHERE a.SearchCacheTypeId = @TypeId AND a.EntityId = @EntityId AND a.SearchCacheTokenId = t.Id)", args);
            }
        }
    }
}
