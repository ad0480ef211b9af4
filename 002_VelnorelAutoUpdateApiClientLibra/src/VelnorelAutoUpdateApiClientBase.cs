/*
 * Empty class with only a parameterless constructor; it holds no state.
 */
namespace Velnorel.AutoUpdate.ApiClient.Library
{
    public class VelnorelAutoUpdateApiClientBase
    {
        public VelnorelAutoUpdateApiClientBase()
        {

        }
    }
}
