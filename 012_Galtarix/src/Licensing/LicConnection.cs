/*
 * Serves one licensing client's requests against a license implementation and a host tracker.
 * Execute is the entry point: it stamps the contact time, unpacks positional boxed arguments for
 * the requested operation and calls the matching public method. It returns null on success or
 * serialized exception bytes on failure, while results travel back through retVal and outArgs.
 * Most methods forward to the implementation and route failures through ThrowLicSrvException;
 * feature checkouts and shared licenses go through the host instead, and the feature table records
 * what this connection holds so Dispose can give it back. That table is also the lock for
 * checkout, release, registration and disposal, and a small cache keyed on transaction log size
 * lets repeated volume requests skip the implementation.
 */
namespace Galtarix.Licensing
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Diagnostics;
    using System.Text;
    using System.Threading;
    using Galtarix.SAL.Common;
    using Galtarix.SAL.SALicImpLib;
    using Galtarix.SAL.Inf;
    using Galtarix.SAL.Server;

    /// <summary>Provides all of the server methods available to the licensing clients.</summary>
    public class LicConnection : IDisposable
    {
        /// <summary>
        /// File version of KSALicenseCommon.dll in the code base folder, read once by the static
        /// constructor and returned by GetServerVersion and with the GetCreateTime operation.
        /// </summary>
        private static string s_strVersion;
        /// <summary>
        /// License implementation that most operations forward to. Dispose sets it to null; after
        /// that ReleaseLicense returns early, and other forwarding calls fail on the null access
        /// and pass that failure to ThrowLicSrvException.
        /// </summary>
        private ILicInterfaceImp m_oImp;
        /// <summary>
        /// Tracker that grants and takes back feature and shared licenses and registers this client
        /// by name; Dispose also sets it to null.
        /// </summary>
        private LicenseTracker m_oHost;
        /// <summary>
        /// Session object handed in at construction; within this class it is only stored and
        /// returned by GetOwnerData.
        /// </summary>
        private SALicSession m_oSession;
        /// <summary>
        /// Host's string form, an exclamation mark, then the client name, e.g. host text "node1"
        /// and name "app" give "node1!app"; used as the registration key with the host and in
        /// ToString.
        /// </summary>
        private string m_strName;
        /// <summary>
        /// Features this connection has checked out through the host, keyed by feature ID with 1 as
        /// a placeholder value; 53 is only the initial capacity. The table is also the monitor that
        /// serialises checkout, release, registration and disposal, so code that changes it or the
        /// session flag should take the same lock.
        /// </summary>
        private Hashtable m_oFeatureTable = new Hashtable(53);
        /// <summary>
        /// Log size seen on the last uncached volume call. It starts at 0, so a first call that
        /// passes 0 counts as a hit and returns the zero defaults without reaching the
        /// implementation. The four UseVolumeLicense variants and UseVolumeActivations all read and
        /// write it.
        /// </summary>
        private int m_nTransactionLogSizeCache;
        /// <summary>
        /// Result code stored by the last uncached call of any of those volume methods and replayed
        /// on a hit.
        /// </summary>
        private int m_nResultCache;
        /// <summary>
        /// License value stored by the last uncached call of the four UseVolumeLicense variants;
        /// UseVolumeActivations does not update it.
        /// </summary>
        private int m_nLicenseCache;
        /// <summary>
        /// Activation string stored by the last uncached UseVolumeActivations call; null until one
        /// has run, so a hit before that returns null.
        /// </summary>
        private string m_strLastActivation;
        /// <summary>
        /// Set once Dispose completes; Dispose then returns at once and ToString shows the disposed
        /// marker. If Dispose fails partway, the catch swallows the error and this stays false, so
        /// a later call tries again.
        /// </summary>
        private bool m_bDisposed;
        /// <summary>
        /// Local time of construction; GetLastAccess counts from it.
        /// </summary>
        private readonly DateTime m_tmCreate;
        /// <summary>
        /// Whole seconds between construction and the last Execute call; 0 until the first call, so
        /// GetLastAccess then gives the creation time.
        /// </summary>
        private int m_lLastContact;
        /// <summary>
        /// True once UseHostLicenseWithOutputs has registered this client with the host. Dispose
        /// unregisters and clears it, so registration happens at most once for a live connection.
        /// </summary>
        private bool m_bGotSession;

        /// <summary>
        /// Reads the file version once, when the type is first used. If the DLL cannot be found,
        /// GetVersionInfo throws and the runtime then reports a TypeInitializationException on
        /// later uses of the class.
        /// </summary>
        static LicConnection()
        {
            string path = Path.Combine(FileResourceExtractor.GetCodeBasePath(), "KSALicenseCommon.dll");
            s_strVersion = FileVersionInfo.GetVersionInfo(path).FileVersion;
        }

        /// <summary>
        /// Creates the connection object for a client.
        /// </summary>
        /// <param name="oImp">The <code>ILicInterfaceImp</code>.</param>
        /// <param name="oHost">The <code>LicenseTracker</code> instance.</param>
        /// <param name="oSession">The <code>SALicSession</code>.</param>
        /// <param name="strName">The object's name.</param>
        internal LicConnection(ILicInterfaceImp oImp, LicenseTracker oHost, SALicSession oSession, string strName)
        {
            m_oImp = oImp;
            m_oHost = oHost;
            m_oSession = oSession;
            // Calls oHost.ToString, so a null host fails here with a NullReferenceException after
            // the first three fields are set.
            m_strName = oHost.ToString() + "!" + strName;
            // DateTime.Now is local time, the same clock Execute uses to compute the contact
            // offset, so the offset and GetLastAccess stay consistent.
            m_tmCreate = DateTime.Now;
        }

        /// <summary>
        /// Leaves every field at its default: no implementation, no host and a creation time of
        /// DateTime.MinValue. Forwarding methods then fail on the null implementation and go
        /// through ThrowLicSrvException.
        /// </summary>
        protected LicConnection() {}

        /// <summary>Dispose of this object.</summary>
        ~LicConnection()
        {
            // Runs the same release path as an explicit Dispose; if Dispose has already succeeded,
            // the disposed flag makes this a no-op.
            Dispose();
        }

        /// <summary>Dispose of this object.</summary>
        public void Dispose()
        {
            // Repeated calls return here, so after a successful run features are released and the
            // client unregistered only once.
            if (m_bDisposed == true)
                return;

            // Any failure, such as the host throwing while releasing a feature, is swallowed by
            // the catch below. State stays as it was at that point and the disposed flag stays
            // unset.
            try
            {
                // The table lock keeps a concurrent checkout or shared-license request from adding
                // entries or registering while the connection is torn down.
                lock (m_oFeatureTable)
                {
                    // Gives back every feature still held before unregistering, so the host
                    // receives the releases ahead of the unregistration.
                    ReleaseAll();

                    // Only clients that obtained a shared license were registered, so only they
                    // are unregistered.
                    if (m_bGotSession)
                    {
                        m_oHost.UnregisterClient(m_strName);
                        m_bGotSession = false;
                    }

                    // Dropping both references makes later forwarding calls fail and
                    // GetConnectedStationName return an empty string.
                    m_oImp = null;
                    m_oHost = null;
                    m_bDisposed = true;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>Gets a value indicating whether this instance is disposed.</summary>
        public bool IsConnInvalid()
        {
            // Reports only the disposed flag, so a connection whose Dispose threw partway still
            // reads as valid.
            return m_bDisposed;
        }

        /// <summary>Converts this object to a <code>String</code>.</summary>
        /// <returns>A <code>String</code> representation of this object.</returns>
        public override string ToString()
        {
            // Builds the current time, ": " and the name, then either " [disposed]" or the last
            // access time in brackets followed by " created: " and the creation time. Both times
            // use the current culture's DateTime format.
            StringBuilder strbuilder = new StringBuilder();
            strbuilder.Append(DateTime.Now);
            strbuilder.Append(": ");
            strbuilder.Append(m_strName);

            if (m_bDisposed)
            {
                strbuilder.Append(" [disposed]");
            }
            else
            {
                strbuilder.Append(" [");
                strbuilder.Append(GetLastAccess());
                strbuilder.Append("] created: ");
                strbuilder.Append(m_tmCreate);
            }

            return strbuilder.ToString();
        }
        /// <summary>Determines the time of the last client contact.</summary>
        /// <returns>The time of the last client contact.</returns>
        public DateTime GetLastAccess()
        {
            // Copies the stored offset into a local and adds it as seconds to the creation time;
            // an offset of 330 on a connection created at 10:00:00 yields 10:05:30.
            int lastContact = 0;
            Interlocked.Exchange(ref lastContact, m_lLastContact);
            return m_tmCreate.AddSeconds(lastContact);
        }

        /// <summary>
        /// Does nothing; the AttachThread operation maps here, so its only effect is the contact
        /// stamp Execute records before dispatching.
        /// </summary>
        public void Noop()
        {
        }

        public DateTime GetNow()
        {
            // Rebuilding from Ticks keeps the local clock value but gives the result
            // DateTimeKind.Unspecified instead of Local.
            return new DateTime(DateTime.Now.Ticks);
        }

		/// <summary>
		/// Static and instance-free; returns the value cached by the static constructor.
		/// </summary>
		public static string GetServerVersion()
		{
			 return s_strVersion;
		}

        /// <summary>Gets the version of the license implementation.</summary>
        /// <returns>The version number of SALicImp.dll.</returns>
        public int GetLicenseVersion()
        {
            // Starts at 0, so 0 is returned if ThrowLicSrvException returns instead of throwing.
            // The simple getters below follow the same default-then-forward shape.
            int nValue = 0;
            try 
            {
                nValue = m_oImp.GetVersion();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return nValue;
        }

        /// <summary>
        /// Used both by the GetActivationChecksum operation and as one entry of GetBaseInfo.
        /// </summary>
        public int GetActivationChecksum()
        {
            int nValue = 0;
            try
            {
                nValue = m_oImp.GetActivationChecksum();
            }
            catch (Exception ex)
            {
                ThrowLicSrvException(ex);
            }
            return nValue;
        }

        /// <summary>Get the ASC Number.</summary>
        /// <returns>The ASC Number as an integer.</returns>
        public int GetAscentSerialNumber()
        {
            // Included in GetBaseInfo as well as served on its own operation.
            int nValue = 0;
            try 
            {
                nValue = m_oImp.GetAscentSerialNumber();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return nValue;
        }

        /// <summary>Get the display string from the ASC Number.</summary>
        /// <returns>The string formatted for display.</returns>
        public string GetDisplayAscentSerialNumber()
        {
            // String.Empty is what the caller gets if the forward fails and the error handler
            // returns.
            string strValue = String.Empty;
            try 
            {
                strValue = m_oImp.GetDisplayAscentSerialNumber();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return strValue;
        }

        /// <summary>
        /// Same shape as GetDisplayAscentSerialNumber but calls the implementation's real-display
        /// method; GetBaseInfo includes both.
        /// </summary>
        public string GetRealDisplayAscentSerialNumber()
        {
            string strValue = String.Empty;
            try 
            {
                strValue = m_oImp.GetRealDisplayAscentSerialNumber();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return strValue;
        }

        /// <summary>Determine whether HLS is in evaluation mode.</summary>
        /// <returns>True if in evaluation mode; otherwise, false.</returns>
        public bool IsEvaluationMode()
        {
            // false is the fallback when the call fails without the handler throwing.
            bool bValue = false;
            try 
            {
                bValue = m_oImp.IsEvaluationMode();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return bValue;
        }

        /// <summary>Activates a license feature.</summary>
        /// <param name="nFeatureID">Feature ID code.</param>
        /// <param name="nResult">Activation code.</param>
        public void CheckOutLicense(int nFeatureID, ref int nResult)
        {
            // Holding the table lock across release, acquire and add keeps the table in step with
            // the host when two requests on this connection race.
            try
            {
                lock (m_oFeatureTable)
                {
                    // A feature already held is given back first, so a repeat checkout swaps one
                    // host license for a fresh one rather than holding two; the table never has
                    // two entries for one ID.
                    if (m_oFeatureTable.Contains(nFeatureID))
                    {
                        m_oHost.ReleaseFeatureLicense(nFeatureID);
                        m_oFeatureTable.Remove(nFeatureID);
                    }
                    // Acquire runs before Add, so if the host throws the entry is not added; a
                    // feature held before this call is then gone from both host and table.
                    m_oHost.AcquireFeatureLicense(nFeatureID, ref nResult);
                    // Add cannot hit a duplicate key here because any earlier entry was removed
                    // above.
                    m_oFeatureTable.Add(nFeatureID, 1);
                }
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }
        
        /// <summary>Checks the license of a feature.</summary>
        /// <param name="nFeatureID">Feature ID code.</param>
        /// <param name="nResult">Activation code.</param>
        public void CheckFeature(int nFeatureID, ref int nResult)
        {
            // Asks the implementation directly and leaves the host and the table untouched, so
            // checking a feature neither takes nor gives back a license.
            try 
            {
                m_oImp.CheckFeatureLicense(nFeatureID, ref nResult);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        /// <summary>Stops using a license feature, or all features when the ID is negative.</summary>
        /// <param name="nFeatureID">The feature ID.</param>
        public void ReleaseLicense(int nFeatureID)
        {
            try
            {
                lock (m_oFeatureTable)
                {
                    // After Dispose the implementation reference is null, so release requests on a
                    // disposed connection return without doing anything.
                    if (m_oImp == null)
                        return;

                    // Zero and positive values name one feature; any negative value, e.g. -1,
                    // releases everything this connection holds.
                    if (nFeatureID >= 0)
                    {
                        // IDs this connection does not hold are ignored and never reach the host.
                        if (m_oFeatureTable.Contains(nFeatureID))
                        {
                            // Removed from the table before the host call, so if the host throws
                            // the feature is no longer tracked here.
                            m_oFeatureTable.Remove(nFeatureID);
                            m_oHost.ReleaseFeatureLicense(nFeatureID);
                        }
                    }
                    else
                    {
                        ReleaseAll();
                    }
                }
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        /// <summary>Uses the equivalent license of a feature.</summary>
        /// <param name="nFeatureID">The feature ID.</param>
        /// <param name="nCount">The number of licenses requested.</param>
        /// <param name="nResult">The activation result.</param>
        /// <remarks>Throws an exception if the feature has an equivalency license and more than one license is requested.</remarks>
        public void CheckLicenseEquivalency(int nFeatureID, int nCount, ref int nResult)
        {
            try
            {
                // An equivalency ID other than -1 together with a count above 1 is rejected. A
                // count of 0 or 1, or an ID of -1, goes on to the shared-license path.
                int id = m_oImp.GetLicenseEquivalencyID(nFeatureID);
                if ((id != -1) && (nCount > 1))
                {
                    // Thrown inside the try, so this error also reaches ThrowLicSrvException like
                    // any failure from the implementation.
                    throw new InvalidOperationException("A license is already available so this feature (" + nFeatureID + ") does not need an equivalency license. " +
                                                        "This usually means either you have already established a license with the server or your web server is out of sync with the machine you obtained the license with.");
                }
                // The requested and available counts the host computes are dropped on this path;
                // only nResult reaches the caller.
                UseLicenseEquivalent(nFeatureID, nCount, ref nResult);
            }
            catch (Exception e)
            {
                ThrowLicSrvException(e);
            }
        }

        /// <summary>
        /// Discards the requested and available outputs of UseHostLicenseWithOutputs and its return
        /// value, leaving nResult as the only result.
        /// </summary>
        public void UseLicenseEquivalent(int nFeatureID, int nCount, ref int nResult)
        {
            int nRequested, nAvailable;
            UseHostLicenseWithOutputs(nFeatureID, nCount, ref nResult, out nRequested, out nAvailable);
        }

        public int UseHostLicenseWithOutputs(int nFeatureID, int nCount, ref int nResult, out int nRequested, out int nAvailable)
        {
            int nLicense;
            try
            {
                // The lock makes register-then-acquire one step for this connection, so two
                // concurrent first calls register the client only once.
                lock (m_oFeatureTable)
                {
                    // The first shared-license request registers the client name with the host;
                    // Dispose undoes it.
                    if (m_bGotSession == false)
                    {
                        m_oHost.RegisterClient(m_strName);
                        m_bGotSession = true;
                    }
                    // Delegates to the host rather than the implementation; the host fills nResult
                    // and the two counts and returns the license value.
                    nLicense = m_oHost.AcquireSharedLicenses(nFeatureID, nCount, ref nResult, out nRequested, out nAvailable);
                }
            }
            catch (Exception e)
            {
                ThrowLicSrvException(e);
                // Out parameters must be assigned on every path that returns, so if the handler
                // returns, both counts and the license come back as -1.
                nRequested = -1;
                nAvailable = -1;
                nLicense = -1;
            }
            return nLicense;
        }

        public int UseVolumeLicense(int nFeatureID, int nCount, ref int nResult, int nTransactionLogSize)
        {
            int nLicense = 0;
            try
            {
                // The cache is keyed only on the transaction log size. A size equal to the last
                // uncached call's replays the stored result and license whatever feature or count
                // is passed. For example, size 12 followed by size 12 for another feature returns
                // the first call's values, while size 13 reaches the implementation and becomes
                // the new key.
                if (nTransactionLogSize == m_nTransactionLogSizeCache)
                {
                    nResult = m_nResultCache;
                    nLicense = m_nLicenseCache;
                }
                else
                {
                    nLicense = m_oImp.UseVolumeLicense(nFeatureID, nCount, ref nResult);
                    // The cache fields are written only after the implementation returns, so a
                    // failed call leaves the previous cache in place.
                    m_nResultCache = nResult;
                    m_nLicenseCache = nLicense;
                    m_nTransactionLogSizeCache = nTransactionLogSize;
                }
            }
            catch (Exception e)
            {
                ThrowLicSrvException(e);
            }
            return nLicense;
        }

        public int UseVolumeLicenseWithStatus(int nFeatureID, int nCount, ref string strTransactionId, ref int nResult, int nTransactionLogSize)
        {
            int nLicense = 0;
            try
            {
                // On a hit strTransactionId keeps the caller's value, since only the result and
                // license are cached.
                if (nTransactionLogSize == m_nTransactionLogSizeCache)
                {
                    nResult = m_nResultCache;
                    nLicense = m_nLicenseCache;
                }
                else
                {
                    nLicense = m_oImp.UseVolumeLicense2(nFeatureID, nCount, ref strTransactionId, ref nResult);
                    m_nResultCache = nResult;
                    m_nLicenseCache = nLicense;
                    m_nTransactionLogSizeCache = nTransactionLogSize;
                }
            }
            catch (Exception e)
            {
                ThrowLicSrvException(e);
            }
            return nLicense;
        }

        public int UseVolumeLicenseWithRollover(int nFeatureID, int nCount, ref int nRequested, ref int nAvailable, ref int nResult, int nTransactionLogSize)
        {
            int nLicense = 0;
            try
            {
                // On a hit nRequested and nAvailable keep the caller's values; only the result and
                // license are replayed.
                if (nTransactionLogSize == m_nTransactionLogSizeCache)
                {
                    nResult = m_nResultCache;
                    nLicense = m_nLicenseCache;
                }
                else
                {
                    // The implementation's out values are written straight into the caller's ref
                    // parameters.
                    nLicense = m_oImp.UseVolumeLicenseWithRollover(nFeatureID, nCount, out nRequested, out nAvailable, ref nResult);
                    m_nResultCache = nResult;
                    m_nLicenseCache = nLicense;
                    m_nTransactionLogSizeCache = nTransactionLogSize;
                }
            }
            catch (Exception e)
            {
                ThrowLicSrvException(e);
            }
            return nLicense;
        }

        public int UseVolumeLicenseWithRolloverStatus(int nFeatureID, int nCount, ref int nRequested, ref int nAvailable, ref string strTransactionId, ref int nResult, int nTransactionLogSize, bool checkBackgroundException)
        {
            int nLicense = 0;
            try
            {
                // Shares the cache with the other volume methods, so a log size recorded by any of
                // them counts as a hit here.
                if (nTransactionLogSize == m_nTransactionLogSizeCache)
                {
                    nResult = m_nResultCache;
                    nLicense = m_nLicenseCache;
                }
                else
                {
                    nLicense = m_oImp.UseVolumeLicenseWithRollover2(nFeatureID, nCount, out nRequested, out nAvailable, ref strTransactionId, ref nResult);
                    m_nResultCache = nResult;
                    m_nLicenseCache = nLicense;
                    m_nTransactionLogSizeCache = nTransactionLogSize;
                }
            }
            catch (Exception e)
            {
                ThrowLicSrvException(e);
            }

            // Runs after the try block, so the background check happens on cache hits as well as
            // fresh calls, and its error is reported separately from any volume failure.
            if (checkBackgroundException)
            {
                CheckBackgroundException();
            }
            return nLicense;
        }

		public string GetSystemLicenseName(int nSystemLicense)
        {
			String strValue = String.Empty;
			try
            {
                strValue = m_oImp.GetSystemLicenseName(nSystemLicense);
			} 
			catch (Exception e) 
			{
                ThrowLicSrvException(e);
			}
			return strValue;
		}

        public bool HasLicenseFeature(int nFeatureID)
        {
            bool bValue = false;
            try 
            {
                // Answers from the implementation, not from this connection's feature table.
                bValue = m_oImp.HasLicense(nFeatureID);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return bValue;
        }

        public void ActivateLicense(string strFingerprint)
        {
            try 
            {
                // The fingerprint goes to the implementation unchanged; only a failure is reported
                // back.
                m_oImp.Activate(strFingerprint);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        public int GetLicenseCount()
        {
            int nValue = 0;
            try 
            {
                // GetLicenseInfoArray uses this count as the upper bound of the indices it reads.
                nValue = m_oImp.GetLicenseCount();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return nValue;
        }

        public byte[] GetLicenseInfoById(int nLicID)
        {
            byte [] btValue = null;

			try
			{
                // The COM info object is wrapped at once, so the releaser frees it when the using
                // block ends, after every property has been copied into the SALicenseInfo.
                var imp = m_oImp.GetLicenseInfoFromID(nLicID);
			    using (var lic = new ComObjectReleaser(imp))
			    {
			        var info = new SALicenseInfo(imp.ID, imp.Name, imp.FeatureCountMax, imp.PeriodicVolumeTime,
			                                     imp.PeriodicVolumeMax, imp.AbsoluteVolumeMax, imp.Expires,
			                                     imp.FeatureCountCurrent, imp.PeriodicVolumeCurrent, imp.PeriodStart,
			                                     imp.AbsoluteVolumeCurrent, imp.SystemLicense);
			        // Only the copied values are serialized; the COM object itself is never passed
			        // to the serializer.
			        btValue = SALicObjectSerializer.SerializeObject(info);
			    }
			}
			catch (Exception e)
			{
                ThrowLicSrvException(e);
			}
            return btValue;
        }

        public byte[] GetLicenseInfoByIndex(int nLicID)
        {
            byte [] btValue = null;

			try
			{
                // Same as GetLicenseInfoById but looks the license up by position, using nLicID as
                // an index.
                var imp = m_oImp.GetLicenseInfoFromIndex(nLicID);
                using (var lic = new ComObjectReleaser(imp))
                {
                    var info = new SALicenseInfo(imp.ID, imp.Name, imp.FeatureCountMax, imp.PeriodicVolumeTime,
                                                 imp.PeriodicVolumeMax, imp.AbsoluteVolumeMax, imp.Expires,
                                                 imp.FeatureCountCurrent, imp.PeriodicVolumeCurrent, imp.PeriodStart,
                                                 imp.AbsoluteVolumeCurrent, imp.SystemLicense);
                    btValue = SALicObjectSerializer.SerializeObject(info);
                }
			}
			catch (Exception e)
			{
                ThrowLicSrvException(e);
			}
            return btValue;
        }

        public byte[] GetLicenseInfoByIndexData(int nLicID, int version)
        {
            byte[] value = null;

            try
            {
                // Index lookup with the format chosen by version; GetLicenseInfoArray calls this
                // with version 2 for each index from 0 up to the license count.
                var imp = m_oImp.GetLicenseInfoFromIndex(nLicID);
                using (var lic = new ComObjectReleaser(imp))
                {
                    value = GetLicenseInfo(imp, version);
                }
            }
            catch (Exception exception)
            {
                ThrowLicSrvException(exception);
            }
            return value;
        }

        public byte[] GetLicenseInfoByIdData(int nLicID, int version)
        {
            byte[] value = null;

            try
            {
                // ID lookup with the same version handling as GetLicenseInfoByIndexData.
                var imp = m_oImp.GetLicenseInfoFromID(nLicID);
                using (var lic = new ComObjectReleaser(imp))
                {
                    value = GetLicenseInfo(imp, version);
                }
            }
            catch (Exception exception)
            {
                ThrowLicSrvException(exception);
            }
            return value;
        }

        private Dictionary<int, string> GetLicenseNames()
        {
            // Pairs the two parallel arrays by position into a dictionary. A repeated ID makes Add
            // throw, and a names array shorter than ids throws IndexOutOfRangeException. Either
            // error goes to ThrowLicSrvException, and if that returns, the entries built so far
            // are returned.
            var value = new Dictionary<int, string>();

            try
            {
                int[] ids;
                string[] names;
                m_oImp.GetLicenseNames(out ids, out names);
                for (int i = 0; i < ids.Length; i++)
                {
                    int id = ids[i];
                    string name = names[i];
                    value.Add(id, name);
                }
            }
            catch (Exception ex)
            {
                ThrowLicSrvException(ex);
            }

            return value;
        }
        
        private byte[] GetLicenseInfo(CLicenseInfoImp imp, int version)
        {
            // Collects the expirable volumes first because both output formats carry them; the
            // volume count is read from the implementation on each loop pass.
            var eVolumes = new List<ACLicInf.IExpirableVolume>();
            for (int i = 0; i < imp.GetExpirableVolumeCount(); i++)
            {
                IExpirableVolumeImp volume = imp.GetExpirableVolumeFromIndex(i);
                eVolumes.Add(new SALicExpirableVolume(volume.VolumeMax, volume.Expires, volume.VolumeCurrent));
            }

            object info;
            // Only version 2 gets the V2 layout with reserve features. Any other number, including
            // the 0 Execute uses when the client sends no version, gets SALicenseInfoExt.
            if (version == 2)
            {
                info = GetLicenseInfoExt(imp, eVolumes);
            }
            else
            {
                info = new SALicenseInfoExt(imp.ID, imp.Name, imp.FeatureCountMax, imp.PeriodicVolumeTime,
                                            imp.PeriodicVolumeMax, imp.AbsoluteVolumeMax, imp.Expires,
                                            imp.FeatureCountCurrent, imp.PeriodicVolumeCurrent, imp.PeriodStart,
                                            imp.AbsoluteVolumeCurrent, imp.SystemLicense, imp.NonExpirableAbsoluteVolumeMax,
                                            imp.NonExpirableAbsoluteVolumeCurrent, eVolumes.ToArray());
            }
            // info is typed as object so either format goes through the same serializer call.
            return SALicObjectSerializer.SerializeObject(info);
        }

        /// <summary>
        /// Builds the V2 snapshot: the expiry and current count of each reserve feature in index
        /// order, plus the reserve ID, with the same fields and expirable volumes as the older
        /// format.
        /// </summary>
        private static SALicenseInfoExtV2 GetLicenseInfoExt(CLicenseInfoImp imp, List<ACLicInf.IExpirableVolume> eVolumes)
        {
            // build the reserve feature objects
            var reserveFeatures = new List<ACLicInf.IReserveFeature>();
            for (int i = 0; i < imp.GetReserveFeatureCount(); i++)
            {
                CReserveFeatureImp feature = imp.GetReserveFeatureFromIndex(i);
                reserveFeatures.Add(new SALicReserveFeature(feature.Expires, feature.CurrentCount));
            }

            var info = new SALicenseInfoExtV2(imp.ID, imp.Name, imp.FeatureCountMax, imp.PeriodicVolumeTime,
                                              imp.PeriodicVolumeMax, imp.AbsoluteVolumeMax, imp.Expires,
                                              imp.FeatureCountCurrent, imp.PeriodicVolumeCurrent, imp.PeriodStart,
                                              imp.AbsoluteVolumeCurrent, imp.SystemLicense,
                                              imp.NonExpirableAbsoluteVolumeMax, imp.NonExpirableAbsoluteVolumeCurrent,
                                              eVolumes.ToArray(), reserveFeatures.ToArray(), imp.GetReserveId());
            return info;
        }

        public void SetLicenseName(int nLicID, string strName)
        {
            try
            {
                // The new name goes to the implementation unchanged; nothing is cached here.
                m_oImp.SetLicenseName(nLicID, strName);
            }
            catch (Exception e)
            {
                ThrowLicSrvException(e);
            }
        }
        
        public void CheckBackgroundException()
        {
            try 
            {
                // Forwards to the implementation's background check. Execute's
                // CheckForBackgroundException operation, the optional check in the rollover-status
                // volume call and GetBackgroundException all go through here.
                m_oImp.CheckForBackgroundException();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        public string GetExpireSoonWarning()
        {
            string strValue = String.Empty;
            try 
            {
                // The warning text comes from the implementation; String.Empty is returned if the
                // call fails and the handler returns.
                strValue = m_oImp.GetExpireSoonWarning();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return strValue;
        }

        public void RemoteCheckOutFeature(string strFingerprint, string strOEMCode, int nActivationCode, int nBackupActivationCode, ref int nBackupPeriod)
        {
            try 
            {
                // nBackupPeriod is passed by reference and receives the implementation's value;
                // Execute returns it as the single out argument.
                m_oImp.RemoteCheckOutFeature(strFingerprint, strOEMCode, nActivationCode, nBackupActivationCode, ref nBackupPeriod);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        public void RemoteCheckInFeatures(string strFingerprint, string strOemCode)
        {
            try 
            {
                m_oImp.RemoteCheckInFeatures(strFingerprint, strOemCode);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        public string GetRemoteActivationCode(string strFingerprint, string strOemCode, ref int nServerChallenge)
        {
            string strValue = String.Empty;
            try 
            {
                // nServerChallenge goes in and comes back through the same reference, and Execute
                // hands the updated value back in outArgs.
                strValue = m_oImp.GetRemoteActivationCode(strFingerprint, strOemCode, ref nServerChallenge);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return strValue;
        }

        /// <summary>
        /// Virtual, unlike the other forwarding methods, so a subclass can replace how a remote
        /// activation code is applied.
        /// </summary>
        public virtual void SetRemoteActivationCode(string strCode, int nClientChallenge, int nClientResponse)
        {
            try 
            {
                m_oImp.SetRemoteActivationCode(strCode, nClientChallenge, nClientResponse);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        public void SetRemoteBackupActivationCode(string strCode, int nServerChallenge, int nClientResponse)
        {
            try 
            {
                m_oImp.SetRemoteBackupActivationCode(strCode, nServerChallenge, nClientResponse);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        public void ResetRemoteBackupExpiration(int nServerTime, int nClientResponse)
        {
            try 
            {
                m_oImp.ResetRemoteBackupExpiration(nServerTime, nClientResponse);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        public void SetRemoteClientInfo(string strFingerprint, string strOemCode, string strClientInfo)
        {
            try 
            {
                m_oImp.SetRemoteClientInfo(strFingerprint, strOemCode, strClientInfo);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        public int GetRemoteClientCount()
        {
            int nValue = 0;
            try 
            {
                // Returns the implementation's count; 0 if the call fails and the handler returns.
                nValue = m_oImp.GetRemoteClientCount();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return nValue;
        }

        public void GetRemoteClientInfo(int nSlot, ref string strFingerprint, ref string strOemCode, ref string strClientInfo)
        {
            try 
            {
                // The three strings are filled by reference for the client at nSlot.
                m_oImp.GetRemoteClientInfo(nSlot, ref strFingerprint, ref strOemCode, ref strClientInfo);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        public int GetRemoteClientVersion(string strFingerprint, string strOemCode)
        {
            int nValue = 0;
            try 
            {
                nValue = m_oImp.GetRemoteClientVersion(strFingerprint, strOemCode);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return nValue;
        }

        public int GetRemoteClientFeatureCount(string strFingerprint, string strOemCode)
        {
            int nValue = 0;
            try 
            {
                // The implementation's count is cast to int before it is returned.
                nValue = (int)m_oImp.GetRemoteClientFeatureCount(strFingerprint, strOemCode);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return nValue;
        }

        public void GetRemoteClientFeature(
            string strFingerprint, 
            string strOemCode, 
            int nIndex, 
            ref int nFeature, 
            ref int nCurrentCount)
        {
            try 
            {
                // The implementation uses out parameters while this method exposes ref ones, so
                // the caller's incoming values are ignored and overwritten.
                m_oImp.GetRemoteClientFeature(strFingerprint, strOemCode, nIndex, out nFeature, out nCurrentCount);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        public string GetCurrentVolumeActivation(ref int nResult)
        {
            string strValue = String.Empty;
            try 
            {
                // nResult goes in by reference and carries the implementation's code back
                // alongside the activation string.
                strValue = m_oImp.GetCurrentVolumeActivation(ref nResult);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return strValue;
        }

        public void SetVolumeActivation(string strCode, int nServerTime, int nClientResponse)
        {
            try 
            {
                m_oImp.SetVolumeActivation(strCode, nServerTime, nClientResponse);
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
        }

        public string GetLastVolumeActivation()
        {
            string strValue = String.Empty;
            try 
            {
                // Reads the implementation's stored value; unrelated to m_strLastActivation, which
                // only UseVolumeActivations fills.
                strValue = m_oImp.GetLastVolumeActivation();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return strValue;
        }

        public string UseVolumeActivations(string strFingerprint, string strOemCode, ref int nResult, int nTransactionLogSize)
        {
            string strValue = String.Empty;
            try
            {
                // Shares the log-size key and result cache with the UseVolumeLicense methods but
                // keeps its own activation string. A size matching an earlier volume-license call
                // therefore replays that call's result with the last stored activation string,
                // which is null if none has been stored.
                if (nTransactionLogSize == m_nTransactionLogSizeCache)
                {
                    nResult = m_nResultCache;
                    strValue = m_strLastActivation;
                }
                else
                {
                    // The fresh result, activation string and log size are stored only after the
                    // implementation returns.
                    strValue = m_oImp.UseVolumeActivations(strFingerprint, strOemCode, ref nResult);
                    m_nResultCache = nResult;
                    m_strLastActivation = strValue;
                    m_nTransactionLogSizeCache = nTransactionLogSize;
                }
            }
            catch (Exception e)
            {
                ThrowLicSrvException(e);
            }
            return strValue;
        }

        public string GetCurrentRemoteSiteGuid(ref int nResult)
        {
            string id = String.Empty;
            try
            {
                // nResult is passed through by reference; the site identifier string is the return
                // value.
                id = m_oImp.GetCurrentRemoteSiteGuid(ref nResult);
            }
            catch (Exception e)
            {
                ThrowLicSrvException(e);
            }
            return id;
        }

        public string GetCurrentCentralSiteGuid(ref int nResult)
        {
            string id = String.Empty;
            try
            {
                // Same shape as GetCurrentRemoteSiteGuid but for the central site.
                id = m_oImp.GetCurrentCentralSiteGuid(ref nResult);
            }
            catch (Exception e)
            {
                ThrowLicSrvException(e);
            }
            return id;
        }

        public int GetLastUnlockCode()
        {
            int nValue = 0;
            try 
            {
                // One of the GetBaseInfo entries as well as its own operation.
                nValue = m_oImp.GetLastUnlockCode();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return nValue;
        }

        public void SetAllRemoteSitesFeatures(string strFingerprint, string strOemCode, ref string strIds, ref int nResult)
        {
            try
            {
                // strIds travels by reference, so the implementation can replace the caller's
                // string; Execute passes in an empty string and returns what comes back.
                m_oImp.SetAllRemoteSitesFeatures(strFingerprint, strOemCode, ref strIds, ref nResult);
            }
            catch (Exception e)
            {
                ThrowLicSrvException(e);
            }
        }

        public void SetVolumeLimits(string strIds, string strSerialNumber, string strCounts)
        {
            try
            {
                m_oImp.SetVolumeLimits(strIds, strSerialNumber, strCounts);
            }
            catch (Exception e)
            {
                ThrowLicSrvException(e);
            }
        }

        private string[] GetMachineIDs()
        {
            // Starts from the MAC address list and puts the implementation's machine ID at the
            // front only when it is missing, so that ID appears once. For example, addresses [A,
            // B] with ID C give [C, A, B], while ID B leaves [A, B].
            var ids = MachineId.MacAddresses;
            string mid = GetMachineID();
            if (!ids.Contains(mid))
            {
                ids.Insert(0, mid);
            }
            return ids.ToArray();
        }

        private string GetMachineID()
        {
            string strValue = String.Empty;
            try 
            {
                // Used directly, by GetMachineIDs and by GetBaseInfo.
                strValue = m_oImp.GetMachineID();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return strValue;
        }

        public string GetProductCode()
        {
            string strValue = String.Empty;
            try 
            {
                // Forwarded as is; also one of the GetBaseInfo entries.
                strValue = m_oImp.GetProductCode();
            } 
            catch (Exception e) 
            {
                ThrowLicSrvException(e);
            }
            return strValue;
        }

        /// <summary>
        /// Dispatches client requests. Arguments arrive boxed and positional, and each case casts
        /// them, so a wrong type throws InvalidCastException and a short array throws
        /// IndexOutOfRangeException; the catch turns these into serialized error bytes like any
        /// other failure. A null return means success, and results travel in retVal and, for
        /// operations with reference values, a new outArgs array whose order each case sets.
        /// </summary>
        public byte[] Execute(ACLicInf.LicOperationEnum oper, object[] args, ref object retVal, ref object[] outArgs)
        {
            // Stores the last contact as whole seconds since creation. An int field lets
            // Interlocked.Exchange publish it atomically for GetLastAccess on other threads. For
            // example, created at 10:00:00 and called at 10:05:30.7 stores 330.
            var delta = (int)(DateTime.Now - m_tmCreate).TotalSeconds;
            Interlocked.Exchange(ref m_lLastContact, delta);

            // Locals that receive ref and out values before they are packed into outArgs; each
            // case starts them from the incoming args or leaves their defaults.
            var nResult = 0;
            int nLastResult = 0, nLastLicense = 0, nLastRequested = 0, nLastAvailable = 0;
            var strLastFingerprint = String.Empty;
            var strLastOemCode = String.Empty;
            var strLastTransactionID = String.Empty;
            var strLastClientInfo = String.Empty;

            // Cleared first so operations without a return value, and failures, leave null;
            // outArgs is replaced only by cases that produce output and otherwise keeps what the
            // caller passed.
            retVal = null;
            try
            {
                switch (oper)
                {
                    case ACLicInf.LicOperationEnum.AttachThread:
                        Noop();
                        break;

                    // Returns the server clock, with the common library's file version as the only
                    // out value.
                    case ACLicInf.LicOperationEnum.GetCreateTime:
                        retVal = GetNow();
                        outArgs = new object[] { GetServerVersion() };
                        break;

                    case ACLicInf.LicOperationEnum.GetVersion:
                        retVal = GetLicenseVersion();
                        break;

                    case ACLicInf.LicOperationEnum.GetActivationChecksum:
                        retVal = GetActivationChecksum();
                        break;

                    case ACLicInf.LicOperationEnum.GetAscentSerialNumber:
                        retVal = GetAscentSerialNumber();
                        break;

                    case ACLicInf.LicOperationEnum.GetDisplayAscentSerialNumber:
                        retVal = GetDisplayAscentSerialNumber();
                        break;

                    case ACLicInf.LicOperationEnum.GetRealDisplayAscentSerialNumber:
                        retVal = GetRealDisplayAscentSerialNumber();
                        break;

                    case ACLicInf.LicOperationEnum.IsEvaluationMode:
                        retVal = IsEvaluationMode();
                        break;

                    // args[0] is the feature ID and args[1] the incoming result code; the updated
                    // code comes back as outArgs[0].
                    case ACLicInf.LicOperationEnum.UseLicense:
                        nResult = (int)args[1];
                        CheckOutLicense((int)args[0], ref nResult);
                        outArgs = new object[] { nResult };
                        break;

                    case ACLicInf.LicOperationEnum.CheckFeatureLicense:
                        nResult = (int)args[1];
                        CheckFeature((int)args[0], ref nResult);
                        outArgs = new object[] { nResult };
                        break;

                    // A negative args[0] releases every feature this connection holds.
                    case ACLicInf.LicOperationEnum.RelinquishLicense:
                        ReleaseLicense((int)args[0]);
                        break;

                    // Served by UseVolumeLicense with args ordered feature, count, result, log
                    // size; the license value, fresh or cached, becomes retVal.
                    case ACLicInf.LicOperationEnum.GetLicenseEquivalencyID:
                        nResult = (int)args[2];
                        retVal = UseVolumeLicense((int)args[0], (int)args[1], ref nResult, (int)args[3]);
                        outArgs = new object[] { nResult };
                        break;

                    // args are feature, count, transaction ID, result and log size; the
                    // transaction ID and result come back in that order.
                    case ACLicInf.LicOperationEnum.GetLicenseEquivalencyID2:
                        strLastTransactionID = (string)args[2];
                        nLastResult = (int)args[3];
                        retVal = UseVolumeLicenseWithStatus((int)args[0], (int)args[1], ref strLastTransactionID, ref nLastResult, (int)args[4]);
                        outArgs = new object[] { strLastTransactionID, nLastResult };
                        break;

                    // args are feature, count, requested, available, result and log size; the out
                    // order is requested, available, result.
                    case ACLicInf.LicOperationEnum.GetLicenseEquivalencyID3:
                        nLastRequested = (int)args[2];
                        nLastAvailable = (int)args[3];
                        nLastResult = (int)args[4];
                        retVal = UseVolumeLicenseWithRollover((int)args[0], (int)args[1], ref nLastRequested, ref nLastAvailable, ref nLastResult, (int)args[5]);
                        outArgs = new object[] { nLastRequested, nLastAvailable, nLastResult };
                        break;

                    // args[6] is the log size. args[7] is optional and, when present, must be a
                    // bool that turns on the background check afterward; an array of seven
                    // elements runs without it.
                    case ACLicInf.LicOperationEnum.UseVolumeLicenseEx:
                        nLastRequested = (int)args[2];
                        nLastAvailable = (int)args[3];
                        strLastTransactionID = (string)args[4];
                        nLastResult = (int)args[5];
                        bool checkBackground = args.Length > 7 && (bool)args[7];
                        retVal = UseVolumeLicenseWithRolloverStatus((int)args[0], (int)args[1], ref nLastRequested, ref nLastAvailable, ref strLastTransactionID, ref nLastResult, (int)args[6], checkBackground);
                        outArgs = new object[] { nLastRequested, nLastAvailable, strLastTransactionID, nLastResult };
                        break;

                    case ACLicInf.LicOperationEnum.Activate:
                        ActivateLicense((string)args[0]);
                        break;

                    case ACLicInf.LicOperationEnum.GetLicenseCount:
                        retVal = GetLicenseCount();
                        break;

                    // Older-format detail for a license ID, as serialized bytes.
                    case ACLicInf.LicOperationEnum.GetLicenseDetail:
                        retVal = GetLicenseInfoById((int)args[0]);
                        break;

                    case ACLicInf.LicOperationEnum.GetLicenseDetailFromIndex:
                        retVal = GetLicenseInfoByIndex((int)args[0]);
                        break;

                    case ACLicInf.LicOperationEnum.SetLicenseName:
                        SetLicenseName((int)args[0], (string)args[1]);
                        break;

                    case ACLicInf.LicOperationEnum.CheckForBackgroundException:
                        CheckBackgroundException();
                        break;

                    case ACLicInf.LicOperationEnum.GetExpireSoonWarning:
                        retVal = GetExpireSoonWarning();
                        break;

                    case ACLicInf.LicOperationEnum.GetSystemLicenseName:
                        retVal = GetSystemLicenseName((int)args[0]);
                        break;

                    case ACLicInf.LicOperationEnum.HasLicense:
                        retVal = HasLicenseFeature((int)args[0]);
                        break;

                    case ACLicInf.LicOperationEnum.GetMachineID:
                        retVal = GetMachineID();
                        break;

                    // Returns a string array with the machine ID first whenever it was not among
                    // the MAC addresses.
                    case ACLicInf.LicOperationEnum.GetMachineIDs:
                        retVal = GetMachineIDs();
                        break;

                    case ACLicInf.LicOperationEnum.GetProductCode:
                        retVal = GetProductCode();
                        break;

                    // Disposes this connection, giving back its features and host registration;
                    // most later operations on it fail inside the forwarding methods.
                    case ACLicInf.LicOperationEnum.RelinquishSession:
                        Dispose();
                        break;

                    // args are fingerprint, OEM code, activation code, backup activation code and
                    // backup period; the updated period is the only out value.
                    case ACLicInf.LicOperationEnum.RemoteCheckOutFeature:
                        nResult = (int)args[4];
                        RemoteCheckOutFeature((string)args[0], (string)args[1], (int)args[2], (int)args[3],
                                              ref nResult);
                        outArgs = new object[] { nResult };
                        break;

                    case ACLicInf.LicOperationEnum.RemoteCheckInFeature:
                        RemoteCheckInFeatures((string)args[0], (string)args[1]);
                        break;

                    case ACLicInf.LicOperationEnum.GetRemoteActivationCode:
                        nResult = (int)args[2];
                        retVal = GetRemoteActivationCode((string)args[0], (string)args[1], ref nResult);
                        outArgs = new object[] { nResult };
                        break;

                    case ACLicInf.LicOperationEnum.SetRemoteActivationCode:
                        SetRemoteActivationCode((string)args[0], (int)args[1], (int)args[2]);
                        break;

                    case ACLicInf.LicOperationEnum.SetRemoteBackupActivationCode:
                        SetRemoteBackupActivationCode((string)args[0], (int)args[1], (int)args[2]);
                        break;

                    case ACLicInf.LicOperationEnum.ResetRemoteBackupExpiration:
                        ResetRemoteBackupExpiration((int)args[0], (int)args[1]);
                        break;

                    case ACLicInf.LicOperationEnum.SetRemoteClientInfo:
                        SetRemoteClientInfo((string)args[0], (string)args[1], (string)args[2]);
                        break;

                    case ACLicInf.LicOperationEnum.GetRemoteClientCount:
                        retVal = GetRemoteClientCount();
                        break;

                    // Reads the client at slot args[0] and returns fingerprint, OEM code and
                    // client info in that order.
                    case ACLicInf.LicOperationEnum.GetRemoteClientInfo:
                        GetRemoteClientInfo((int)args[0], ref strLastFingerprint, ref strLastOemCode, ref strLastClientInfo);
                        outArgs = new object[] { strLastFingerprint, strLastOemCode, strLastClientInfo };
                        break;

                    case ACLicInf.LicOperationEnum.GetRemoteClientVersion:
                        retVal = GetRemoteClientVersion((string)args[0], (string)args[1]);
                        break;

                    case ACLicInf.LicOperationEnum.GetRemoteClientFeatureCount:
                        retVal = GetRemoteClientFeatureCount((string)args[0], (string)args[1]);
                        break;

                    // The feature ID lands in nLastResult and the current count in nLastLicense,
                    // so outArgs holds the feature first, then the count.
                    case ACLicInf.LicOperationEnum.GetRemoteClientFeature:
                        GetRemoteClientFeature((string)args[0], (string)args[1], (int)args[2], ref nLastResult, ref nLastLicense);
                        outArgs = new object[] { nLastResult, nLastLicense };
                        break;

                    case ACLicInf.LicOperationEnum.GetCurrentVolumeActivation:
                        // args[0] is the incoming result code; the activation string is retVal and
                        // the updated code outArgs[0].
                        int result = (int)args[0];
                        retVal = GetCurrentVolumeActivation(ref result);
                        outArgs = new object[] { result };
                        break;

                    case ACLicInf.LicOperationEnum.SetVolumeActivation:
                        SetVolumeActivation((string)args[0], (int)args[1], (int)args[2]);
                        break;

                    case ACLicInf.LicOperationEnum.GetLastVolumeActivation:
                        retVal = GetLastVolumeActivation();
                        break;

                    case ACLicInf.LicOperationEnum.UseVolumeActivations:
                        nResult = (int)args[2];
                        retVal = UseVolumeActivations((string)args[0], (string)args[1], ref nResult, (int)args[3]);
                        outArgs = new object[] { nResult };
                        break;

                    case ACLicInf.LicOperationEnum.GetCurrentRemoteSiteGuid:
                        nResult = (int)args[0];
                        retVal = GetCurrentRemoteSiteGuid(ref nResult);
                        outArgs = new object[] { nResult };
                        break;

                    case ACLicInf.LicOperationEnum.GetCurrentCentralSiteGuid:
                        nResult = (int)args[0];
                        retVal = GetCurrentCentralSiteGuid(ref nResult);
                        outArgs = new object[] { nResult };
                        break;

                    case ACLicInf.LicOperationEnum.GetLastUnlockCode:
                        retVal = GetLastUnlockCode();
                        break;

                    // Only args[0], args[1] and args[3] are read; the IDs string starts empty, and
                    // whatever the implementation writes back is outArgs[0], followed by the
                    // result code.
                    case ACLicInf.LicOperationEnum.SetAllRemoteSitesFeatures:
                        nLastResult = (int)args[3];
                        SetAllRemoteSitesFeatures((string)args[0], (string)args[1], ref strLastFingerprint, ref nLastResult);
                        outArgs = new object[] { strLastFingerprint, nLastResult };
                        break;

                    case ACLicInf.LicOperationEnum.SetVolumeLimits:
                        SetVolumeLimits((string)args[0], (string)args[1], (string)args[2]);
                        break;

                    // Goes through the equivalency check, so a count above 1 for a feature with an
                    // equivalency ID fails.
                    case ACLicInf.LicOperationEnum.UseVolumeLicense:
                        nResult = (int)args[2];
                        CheckLicenseEquivalency((int)args[0], (int)args[1], ref nResult);
                        outArgs = new object[] { nResult };
                        break;

                    // Skips the equivalency check and goes straight to the host.
                    case ACLicInf.LicOperationEnum.UseVolumeLicense2:
                        nResult = (int)args[2];
                        UseLicenseEquivalent((int)args[0], (int)args[1], ref nResult);
                        outArgs = new object[] { nResult };
                        break;

                    // Same host path, but the license value is returned and the requested and
                    // available counts follow the result in outArgs.
                    case ACLicInf.LicOperationEnum.UseVolumeLicenseDetailed:
                        nResult = (int)args[2];
                        retVal = UseHostLicenseWithOutputs((int)args[0], (int)args[1], ref nResult, out nLastRequested, out nLastAvailable);
                        outArgs = new object[] { nResult, nLastRequested, nLastAvailable };
                        break;

                    // args[0] is a license index. The optional args[1] picks the format and
                    // defaults to 0, which selects the older extended layout.
                    case ACLicInf.LicOperationEnum.UseVolumeLicense3:
                        {
                            int version = 0;
                            if (args.Length > 1)
                            {
                                version = (int)args[1];
                            }
                            retVal = GetLicenseInfoByIndexData((int)args[0], version);
                            break;
                        }

                    // Same as the case above, but args[0] is a license ID.
                    case ACLicInf.LicOperationEnum.UseVolumeLicense4:
                        {
                            int version = 0;
                            if (args.Length > 1)
                            {
                                version = (int)args[1];
                            }
                            retVal = GetLicenseInfoByIdData((int)args[0], version);
                            break;
                        }

                    case ACLicInf.LicOperationEnum.GetLicensesNames:
                        retVal = GetLicenseNames();
                        break;

                    // Gathers a snapshot of server state in one round trip. Each getter is
                    // wrapped, so a failure in one becomes that entry's Exception instead of
                    // stopping the rest. The whole list is outArgs[0], and its entries are
                    // positional, so their order is part of what the caller receives.
                    case ACLicInf.LicOperationEnum.GetBaseInfo:
                        ServerData ids;
                        ServerData names;
                        // License names are fetched once and split into two entries; if that call
                        // fails, both entries get empty arrays and carry the same exception.
                        try
                        {
                            int[] rawIds;
                            string[] rawNames;
                            // Calls the implementation directly instead of GetLicenseNames, so the
                            // raw arrays are kept and no dictionary is built.
                            m_oImp.GetLicenseNames(out rawIds, out rawNames);
                            ids = new ServerData(rawIds);
                            names = new ServerData(rawNames);
                        }
                        catch (Exception ex)
                        {
                            ids = new ServerData(new int[0]) { Exception = ex };
                            names = new ServerData(new string[0]) { Exception = ex };
                        }
                        // Index 12 holds the background exception itself, or null, instead of a
                        // ServerData wrapper like the other entries.
                        outArgs = new object[] { new ArrayList { CreateServerData<DateTime>(GetNow), 
                                                                 CreateServerData<int>(GetLicenseVersion), 
                                                                 CreateServerData<bool>(IsEvaluationMode), 
                                                                 CreateServerData<int>(GetAscentSerialNumber), 
                                                                 CreateServerData<string>(GetDisplayAscentSerialNumber), 
                                                                 CreateServerData<string>(GetRealDisplayAscentSerialNumber), 
                                                                 CreateServerData<string>(GetMachineID), 
                                                                 CreateServerData<string>(GetProductCode), 
                                                                 CreateServerData<int>(GetActivationChecksum), 
                                                                 CreateServerData<byte[][]>(GetLicenseInfoArray), 
                                                                 ids, 
                                                                 names,
                                                                 GetBackgroundException(),
                                                                 CreateServerData<string>(GetExpireSoonWarning),
                                                                 CreateServerData<int>(GetLastUnlockCode)} };
                        break;

                    // Accepted but does no work and returns success with no results; the same goes
                    // for ReturnVLR and for any operation this switch does not list.
                    case ACLicInf.LicOperationEnum.UseVLRS:
                        break;

                    case ACLicInf.LicOperationEnum.ReturnVLR:
                        break;
                }
                return null;
            }
            catch (Exception e)
            {
                // Failures come back as serialized exception bytes in the return value, so callers
                // tell success from failure by checking for null.
                var data = SALicObjectSerializer.SerializeObject(e);
                return data;
            }
        }

        /// <summary>
        /// Turns the background check into a value: null when the check passes, otherwise whichever
        /// exception escaped it.
        /// </summary>
        internal Exception GetBackgroundException()
        {
            try
            {
                CheckBackgroundException();
                return null;
            }
            catch (Exception exception)
            {
                return exception;
            }
        }

        /// <summary>
        /// Runs the getter and wraps its value; on any exception it wraps null with that exception
        /// attached, which lets GetBaseInfo continue past single failures.
        /// </summary>
        internal ServerData CreateServerData<T>(Func<T> func)
        {
            try
            {
                var returnValue = func();
                return new ServerData(returnValue);
            }
            catch (Exception exception)
            {
                return new ServerData(null){Exception = exception};
            }
        }

        /// <summary>
        /// Serializes each license in V2 format by index, from 0 up to the count reported now. A
        /// failure that escapes on any index is recorded by CreateServerData for the whole array. A
        /// negative count makes the List capacity argument throw ArgumentOutOfRangeException.
        /// </summary>
        internal byte[][] GetLicenseInfoArray()
        {
            var count = GetLicenseCount();
            var details = new List<byte[]>(count);
            for (int i = 0; i < count; i++)
            {
                details.Add(GetLicenseInfoByIndexData(i, 2));
            }
            return details.ToArray();
        }

        /// <summary>Gets the host name.</summary>
        /// <returns>The host name.</returns>
        internal string GetConnectedStationName()
        {
            // Empty after Dispose, since the host reference is cleared.
            return m_oHost == null ? String.Empty : m_oHost.ToString();
        }

        internal SALicSession GetOwnerData()
        {
            // Returns the session given at construction; Dispose does not clear it.
            return m_oSession;
        }

        /// <summary>Gets the count of features in use.</summary>
        /// <returns>The count of features in use.</returns>
        internal int GetFeatureCountConnectionMaxUses()
        {
            // Counts held features without taking the table lock, so the value can lag behind a
            // checkout or release that is running.
            return m_oFeatureTable.Keys.Count;
        }

        /// <summary>Gets the host.</summary>
        internal LicenseTracker Host
        {
            // Null after Dispose.
            get { return m_oHost; }
        }

        /// <summary>
        /// Expects the caller to hold the table lock, as Dispose and ReleaseLicense do.
        /// </summary>
        protected void ReleaseAll()
        {
            // Iterates a shallow copy because removing keys from the Hashtable while enumerating
            // it would throw InvalidOperationException.
            var clone = (Hashtable)m_oFeatureTable.Clone();
            foreach (int nFeatureID in clone.Keys)
            {
                // Each entry is removed before the host call, so if the host throws midway, the
                // features already handled are gone from the table and the rest remain.
                m_oFeatureTable.Remove(nFeatureID);
                m_oHost.ReleaseFeatureLicense(nFeatureID);
            }
        }

        private void ThrowLicSrvException(Exception ex)
        {
            // Hands the error, this connection and the current implementation to SALicInterface;
            // after Dispose the implementation passed is null.
            SALicInterface.ThrowLicSrvException(this, ex, m_oImp);
        }
    }
}
