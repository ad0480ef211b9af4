namespace ZALNOVIO.Library.Models
{
    /// <summary>Ids stored for a notable query and its optional parent.</summary>
    public class SQLServerMergedQuery
    {
        public bool HasParent { get; set; }
        public int ParentId { get; set; }
        public int ChildId { get; set; }
    }

    public class SQLServerInstance
    {
    }

    /// <summary>A monitored computer, as stored in the meta database.</summary>
    public class Computer
    {
        public string Name { get; set; }
        public int DomainId { get; set; }
        public int CredentialId { get; set; }
        public bool FullyQualifyWMI { get; set; }
    }

    public class Domains
    {
        public bool IsWorkgroup { get; set; }
        public string FullyQualifiedName { get; set; }
    }

    public class Credentials
    {
        public int DomainId { get; set; }
    }

    public class SearchCacheType
    {
        public int Id { get; set; }
    }

    /// <summary>One search word of an entity with its weight.</summary>
    public class SearchCacheItem
    {
        public SearchCacheItem(string word, int weight)
        {
            Word = word;
            Weight = weight;
        }

        public string Word { get; private set; }
        public int Weight { get; private set; }
    }
}

// Imported by EngineRepositoryExtensions; nothing in it is used.
namespace ZALNOVIO.Library.Models.Bag.Models
{
}
