/*
 * Registers a SQL query text and an optional parent query text as rows through the
 * MergeSQLServerNotableQuery stored procedure, and returns their ids. Each text is hashed by
 * SQLStatementLogicHashUtility, and the hash is looked up in the "Default" cache region before the
 * database is called. A database result is written back to the cache and passed to
 * Parser.ReCacheSingleEntity. The parent is resolved first because its id becomes part of the
 * child's cache key and a stored-procedure parameter.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using ZALNOVIO.Library.ADORepository;
using ZALNOVIO.Library.Models.Bag.Models;
using ZALNOVIO.Library.Models;
using GALRINOR.Library.Common.Config;
using ZALNOVIO.EngineLibrary.SearchCache;
using System.Threading.Tasks;
using ZALNOVIO.Client.Services.Caching;
using ZALNOVIO.Client.Services.Caching.Classes.Caching.Models;

namespace ZALNOVIO.EngineLibrary
{
	/// <summary>
	/// Stateless static helpers; every call opens its own SqlConnection from
	/// RepositoryHelper.MetaConnectionString.
	/// </summary>
	public static class EngineRepositoryExtensions
	{
		// Wrapper that returns the parent id of the merged query
		public static int MergeSQLServerNotableQuery_Cached(DateTime collectionDate, string queryText, int maximumQueryLength, string extraSalt = null)
		{
			// No parent text is passed here, so the parent branch never runs and the result comes
			// from the no-parent return, where ParentId equals the child's own id.
			var merged = MergeSQLServerNotableQuery_Cached(collectionDate, string.Empty, queryText, null, maximumQueryLength, extraSalt);
			return merged.ParentId;
		}

		// Extended merged query execution: returns a ZALNOVIO.Library.Models.SQLServerMergedQuery
		public static ZALNOVIO.Library.Models.SQLServerMergedQuery MergeSQLServerNotableQuery_Cached(DateTime collectionDate, string commandType, string queryText, string queryParentText, int maximumQueryLength, string extraSalt = null)
		{
			// Normalize inputs
			queryText = (queryText ?? string.Empty).Trim();
			queryParentText = (queryParentText ?? string.Empty).Trim();

			// A whitespace-only parent becomes empty after trimming and is then treated as no
			// parent at all.
			if (queryParentText == string.Empty) queryParentText = null;
			// A parent identical to the query is dropped, which means a query is never linked to
			// itself.
			if (queryText == queryParentText) queryParentText = null;

			// compute parent hashes first if needed
			int? parentOutput = null;

            if (queryParentText != null)
			{
				// Check cache first
                var parentHashString = string.Empty;
                var parentHash = SQLStatementLogicHashUtility.Calculate(queryParentText, out parentHashString, extraSalt);
                string queryParentCacheKey = "MergeSQLServerNotableQuery_Cached_Parent_" + BitConverter.ToString(parentHash);
                // The async cache lookup is run on the thread pool and blocked on with .Result, so
                // this method stays synchronous.
                var parentQueryId = Task.Run(async () =>
                {
                    return await CacheService.Instance.GetCacheItem<CacheInt32>(queryParentCacheKey, "Default");
                }).Result;
                if (parentQueryId != null && parentQueryId.Value != null)
                {
                    parentOutput = parentQueryId.ToInt;
                }

                // A cached zero counts as a miss, as does a missing entry, so the database is
                // called in both cases.
                if (parentOutput == null || parentOutput == 0)
				{
					using (var connection = new SqlConnection(RepositoryHelper.MetaConnectionString.ToString()))
					{
						connection.Open();
						try
						{
							using (var command = new SqlCommand("MergeSQLServerNotableQuery", connection))
							{
								command.CommandTimeout = Utilities.GetCommandTimeoutConfigValue();
								command.CommandType = CommandType.StoredProcedure;
								command.Parameters.AddWithValue("@LogicHash", parentHash);
								// The parent row is merged with no parent id and no command type
								// of its own.
								command.Parameters.AddWithValue("@SQLServerNotableQueryParentId", null);
								command.Parameters.AddWithValue("@CollectionDate", collectionDate);
								command.Parameters.AddWithValue("@CommandType", null);
								// A maximumQueryLength of zero or less means no truncation; for
								// example, with a limit of 4000, a 5000-character text is cut to
								// its first 4000 characters.
								if (maximumQueryLength > 0)
								{
									// @SQLText receives the hash string from Calculate, while
									// @OriginalText receives the trimmed raw text.
									command.Parameters.AddWithValue("@SQLText", parentHashString.Length > maximumQueryLength ? parentHashString.Substring(0, maximumQueryLength) : parentHashString);
									command.Parameters.AddWithValue("@OriginalText", queryParentText.Length > maximumQueryLength ? queryParentText.Substring(0, maximumQueryLength) : queryParentText);
								}
								else
								{
									command.Parameters.AddWithValue("@SQLText", parentHashString);
									command.Parameters.AddWithValue("@OriginalText", queryParentText);
								}

								parentOutput = (int)command.ExecuteScalar();
                                // The cache write is not awaited and its continuation does
                                // nothing, so execution goes on before the write completes.
                                CacheService.Instance.AddCacheItem<CacheInt32>(queryParentCacheKey, "Default", new CacheInt32(parentOutput)).ContinueWith((t)=>
                                {
                                    return;
                                });
								if (parentOutput != null && parentOutput > 0)
								{
                                    // Only positive ids are pushed to the parser cache, keyed by
                                    // entity name, id and hash string.
                                    Parser.ReCacheSingleEntity("SQLServerNotableQuery", parentOutput.Value, parentHashString);
								}
							}
							connection.Close();
						}
						catch { throw; }
						finally { if (connection.State == ConnectionState.Open) connection.Close(); }
					}
				}
			}

			// now compute child
			var output = 0;
            var hashString = string.Empty;
            var hash = SQLStatementLogicHashUtility.Calculate(queryText, out hashString, extraSalt);
            // The parent id (0 when there is none) is prefixed to the hex hash, so the same child
            // text under different parents uses different cache entries; for example, parent 42
            // gives "..._Child_42" followed by the hyphen-separated hash bytes.
            string queryCacheKey = "MergeSQLServerNotableQuery_Cached_Child_" + parentOutput.GetValueOrDefault() + BitConverter.ToString(hash);
            var queryId = Task.Run(async () =>
            {
                return await CacheService.Instance.GetCacheItem<CacheInt32>(queryCacheKey, "Default");
            }).Result;
            if (queryId != null && queryId.Value != null)
            {
                output = queryId.ToInt;
            }

            if (output == 0)
			{
				using (var connection = new SqlConnection(RepositoryHelper.MetaConnectionString.ToString()))
				{
					connection.Open();
					try
					{
						using (var command = new SqlCommand("MergeSQLServerNotableQuery", connection))
						{
							command.CommandTimeout = Utilities.GetCommandTimeoutConfigValue();
							command.CommandType = CommandType.StoredProcedure;
							command.Parameters.AddWithValue("@LogicHash", hash);
							// This is null when there is no parent, so the child row is merged
							// without a parent link.
							command.Parameters.AddWithValue("@SQLServerNotableQueryParentId", parentOutput);
							command.Parameters.AddWithValue("@CollectionDate", collectionDate);
							command.Parameters.AddWithValue("@CommandType", commandType);
							if (maximumQueryLength > 0)
							{
								// Truncation follows the same rule as for the parent texts above.
								command.Parameters.AddWithValue("@SQLText", hashString.Length > maximumQueryLength ? hashString.Substring(0, maximumQueryLength) : hashString);
								command.Parameters.AddWithValue("@OriginalText", queryText.Length > maximumQueryLength ? queryText.Substring(0, maximumQueryLength) : queryText);
							}
							else
							{
								command.Parameters.AddWithValue("@SQLText", hashString);
								command.Parameters.AddWithValue("@OriginalText", queryText);
							}
							
							// The stored procedure's scalar result is taken as the child's id.
							output = (int)command.ExecuteScalar();
                            CacheService.Instance.AddCacheItem<CacheInt32>(queryCacheKey, "Default", new CacheInt32(output)).ContinueWith((t) =>
                            {
                                return;
                            });
                            if (output > 0)
                            {
                                Parser.ReCacheSingleEntity("SQLServerNotableQuery", output, hashString);
                            }
                        }
						connection.Close();
					}
					catch { throw; }
					finally { if (connection.State == ConnectionState.Open) connection.Close(); }
				}
			}

			// Return merged entity with both ids
			if (parentOutput != null && parentOutput != 0)
			{
				// A resolved non-zero parent makes the result carry two distinct ids.
				return new ZALNOVIO.Library.Models.SQLServerMergedQuery { HasParent = true, ParentId = parentOutput.Value, ChildId = output };
			}

			// Without a parent, both ParentId and ChildId hold the child's id.
			return new ZALNOVIO.Library.Models.SQLServerMergedQuery { HasParent = false, ParentId = output, ChildId = output };
		}
	}
}
