/*
 * Holds an account ID paired with its latest time value.
 */
using System;

namespace CyviTia.AddinUtils
{
    public class SyncTime
    {
        public string AccountID;
        public DateTime LatestTime;
    }
}
