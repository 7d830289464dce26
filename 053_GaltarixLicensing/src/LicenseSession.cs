/*
 * Holds one licensing session: the machine, session, instance, merge and id values go to the base
 * class, while this class adds the database server time, last usage time and creation time, all
 * set only in the constructor.
 */
using System;
using Galtarix.SAL.Common;

namespace Galtarix.Licensing
{
    internal class LicenseSession : SALicSession
    {
        public LicenseSession(DateTime dbServerDateTime, DateTime lastUsage, DateTime creationTime,
            string machine, long windowsSessionId, long instance, bool isMerge, string sharedId, string userId) :
            base(machine, windowsSessionId, instance, isMerge, sharedId, userId)
        {
            DbServerDateTime = dbServerDateTime;
            LastUsage = lastUsage;
            CreationTime = creationTime;
        }


        public DateTime DbServerDateTime
        { get; private set; }

        public DateTime LastUsage
        { get; private set; }

        public DateTime CreationTime
        { get; private set; }


        public override string ToString()
        {
            // Produces four lines, with the base text second, then appends Environment.NewLine as
            // the trailing argument.
            return string.Format(
@"dbServerDateTime:{0}
{1}
lastUsage:     {2}
creationTime:  {3}
{4}",
                DbServerDateTime, base.ToString(), LastUsage, CreationTime, Environment.NewLine);
        }
    }
}
