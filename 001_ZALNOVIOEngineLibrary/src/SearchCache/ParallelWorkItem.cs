/*
 * Carries one cache type id, entity id and text as a single work-item object.
 */
namespace ZALNOVIO.EngineLibrary.SearchCache
{
    public class ParallelWorkItem
    {
        public int CacheTypeId { get; set; }
        
        
        public int Id { get; set; }

        public string Text { get; set; }
    }
}
