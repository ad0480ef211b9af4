/*
 * Groups fixed application code strings under nested static classes; being const, their values are
 * compiled into any calling assembly.
 */
namespace Velnorel.AutoUpdate.ApiClient.Library
{
    public static class AutoUpdateApiClientConstants
    {
        public static class ApplicationCodes
        {
            public const string VelnorelPerformanceSuite = "Velnorel_Performance_Suite";
            public const string SQLScriptDeploy = "SQL_Script_Deploy";
            public const string SQLScriptGenerator = "SQL_Script_Generator";
        }
    }
}
