/*
 * Holds an instance and its connection string with a poll count and first and last poll times,
 * which stay null until set.
 */
using System;
using ZALNOVIO.Library.Models;

namespace ZALNOVIO.EngineLibrary
{
    public class ValidActiveSessionInstance
    {
        public SQLServerInstance Instance { get; set; }
        
        
        public string ConnectionString { get; set; }

        public int Pollings { get; set; }
        
        public DateTime? FirstPoll { get; set; }
        
        public DateTime? LastPoll { get; set; }
    }
}
