using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;
using Galtarix.Licensing.Activation.LicenseTypes;
using Galtarix.Licensing.SharedData;
using Galtarix.SAL.Common;

namespace Galtarix.Licensing
{
   /// <summary>
   /// Session of connection to licensing database.
   /// </summary>
   internal partial class LicenseActivationManager
   {
      private readonly string mConnectionString;
      private readonly string mDeploymentType;
      private readonly string mTenantCode;
      private LicenseActivationData mLicenseActivation;
      private readonly ReaderWriterLockSlim mLock = new ReaderWriterLockSlim();
      private DateTime mLastUpdateTime;


      /// <summary>
      /// Constructor.
      /// </summary>
      /// <param name="connectionString">Connection string to a database.</param>
      /// <param name="tenantCode"> </param>
      /// <param name="deploymentType"> </param>
      /// <exception cref="DatabaseAccessException">When we cannot access database.</exception>
      internal LicenseActivationManager(string connectionString, string tenantCode, string deploymentType)
      {
         mConnectionString = connectionString;
         mTenantCode = tenantCode;
         mDeploymentType = deploymentType;
         // Loads the activation once during construction, so database access errors surface here
         // rather than on first use.
         RefreshActivation();
      }

      /// <summary>
      /// Return connection string to shared db license session.
      /// </summary>
      private string ConnectionString
      {
         get
         {
            return mConnectionString;
         }
      }

      /// <summary>
      /// Return tenant code for this session.
      /// </summary>
      internal string TenantCode
      {
         get
         {
            return mTenantCode;
         }
      }

      /// <summary>
      /// Return deployment type for this session.
      /// </summary>
      internal string DeploymentType
      {
         get
         {
            return mDeploymentType;
         }
      }

      /// <inheritdoc/>
      public LicenseActivationData LicenseActivation
      {
         get
         {
            return mLicenseActivation;
         }
      }

      /// <inheritdoc/>
      public Guid SystemActivationId
      {
         get
         {
            if (null == LicenseActivation) return Guid.Empty;
            return LicenseActivation.SystemActivationId;
         }
      }

      /// <inheritdoc/>
      public string SerialNumber
      {
         get
         {
            if (null == LicenseActivation) return null;
            return LicenseActivation.SerialNumber;
         }
      }//SerialNumber

      /// <inheritdoc/>
      public int NumericSerialNumber
      {
         get
         {
            // Parses whatever SerialNumber returns, including null when no activation is held.
            return new LicenseHeader(SerialNumber).NumericSerialNumber;
         }
      }

      /// <inheritdoc/>
      public string DbServerName
      {
         get
         {
            if (null == mLicenseActivation) return Constants.EMPTY;
            return mLicenseActivation.DbServerName;
         }
      }

      /// <inheritdoc/>
      public DateTime DbServerDateTime
      {
         get
         {
            // Without an activation, the local clock stands in for the database server time.
            if (null == LicenseActivation) return DateTime.Now;
            return mLicenseActivation.DbServerDateTime;
         }
      }

      /// <inheritdoc/>
      public string MachineId
      {
         get
         {
            if (null == LicenseActivation) return Constants.EMPTY;
            return LicenseActivation.MachineId;
         }
      }

      /// <inheritdoc/>
      public int Version
      {
         get
         {
            if (null == mLicenseActivation) return 0;
            return mLicenseActivation.Version;
         }
      }

      /// <inheritdoc/>
      public DateTime LicenseCheckTime
      {
         get
         {
            return mLastUpdateTime;
         }
         private set
         {
            mLastUpdateTime = value;
         }
      }

      /// <inheritdoc/>
      public Guid ActivationId
      {
         get
         {
            if (null == LicenseActivation) return Guid.Empty;
            return LicenseActivation.ActivationId;
         }
      }


      /// <summary>
      /// Get volume license by its feature id.
      /// </summary>
      /// <returns>Volume license or null.</returns>
      public VolumeLicense GetVolumeLicense(int featureId)
      {
         LicenseType featureLicense = GetLicense(featureId);

         if (null == featureLicense) return null;

         // A license that exists but is not a VolumeLicense also yields null, so null does not
         // prove the feature is missing.
         return featureLicense as VolumeLicense;
      }

      /// <summary>
      /// Return true if license for license id: licenseId exists.
      /// </summary>
      /// <param name="licenseId">Id of license.</param>
      /// <returns>True when license exists.</returns>
      public bool HasLicense(int licenseId)
      {
         return null != GetLicense(licenseId);
      }

      /// <summary>
      /// Read license activation from database and update the stored one.
      /// </summary>
      /// <returns>True when the stored activation has been replaced.</returns>
      /// <exception cref="DatabaseAccessException"></exception>
      public bool RefreshActivation()
      {
         bool res = false;
         using (SAKdbLog log = new SAKdbLog())
         {
            // The write lock covers the read, the comparison and the swap, so two refreshes cannot
            // interleave and leave mismatched activation data.
            WriteLockScope writer = new WriteLockScope(mLock);
            using (writer)
            {
               var dbAccess = SessionStore.GetSession(ConnectionString);
               LicenseActivationData licenseActivationData =
                  dbAccess.ReadLicenseActivation(TenantCode, DeploymentType);

               // Reset inside the lock, so res reflects only the decision taken while the lock is
               // held.
               res = false;

               if (!string.IsNullOrEmpty(licenseActivationData.ActivationCode))
               {
                  log.Log(string.Format(
                     "Export license state: {0}.",
                     (mLicenseActivation == null ? "EMPTY" : "ACTIVATED")));
                  // The "Saved" values come from the database row just read; the "Opened" values
                  // below come from the activation held before this refresh.
                  log.LogVariable("Saved mLicenseActivation.ActivationId", licenseActivationData.ActivationId);
                  log.LogVariable("Saved mLicenseActivation.SystemActivationId", licenseActivationData.SystemActivationId);

                  if (mLicenseActivation != null)
                  {
                     log.LogVariable("Opened mLicenseActivation.ActivationId", mLicenseActivation.ActivationId);
                     log.LogVariable("Opened mLicenseActivation.SystemActivationId", mLicenseActivation.SystemActivationId);
                  }

                  if (mLicenseActivation == null ||
                      licenseActivationData.ActivationId != mLicenseActivation.ActivationId ||
                      licenseActivationData.SystemActivationId != mLicenseActivation.SystemActivationId)
                  {
                     log.Log("Different or no activations activation, (re)open all features.");
                     mLicenseActivation = licenseActivationData;
                     // A new or different activation (either id changed) replaces the stored one
                     // and reports true so callers recheck every feature.
                     res = true;
                  }
                  else if (mLicenseActivation.UpdateDatabaseProperties(licenseActivationData))
                  {
                     log.Log("No change in activation.");
                  }
                  else
                  {
                     log.Log("Database properties changed, recheck licenses.");
                     mLicenseActivation = licenseActivationData;
                     res = true;
                  }
               }
               else
               {
                  log.Log("Didn't find actived activation in database, set license activation to null. This will (re)check all licenses.");
                  mLicenseActivation = null;
               }


               //Save data.
               if (mLicenseActivation == null)
               {
                  mLicenseActivation = licenseActivationData;
                  res = true;
               }

               // The check time is stamped on every refresh, including ones that change nothing.
               UpdateLastLicenseCheckTime();

               log.LogVariable("result", res);
            }
         }

         return res;
      }

      /// <summary>
      /// Check provided license lines.
      /// </summary>
      public bool ValidateLicenses(IEnumerable<LicenseType> V2LicenseLines)
      {
         StringBuilder fullLicense = new StringBuilder();
         StringBuilder onlyRequestFeaturesLicenses = new StringBuilder();

         foreach (var license in V2LicenseLines)
         {
            fullLicense.Append(license.GetLine());
            // Machine id and header lines go into the full text only; every other line is also
            // re-emitted as a LicenseName line into the requested-features text.
            if (!(license is MachineIdLicense) &&
                !(license is LicenseHeader))
            {
               onlyRequestFeaturesLicenses.Append(
                  new LicenseName(license.LicenseID, true, license.Name).GetLine());
            }
         }
         // The third argument separates this path from ValidateLicenseText, which passes no
         // requested-features text and true.
         return CheckLicences(fullLicense.ToString(), onlyRequestFeaturesLicenses.ToString(), false);
      }

      /// <summary>
      /// Check provided full license text.
      /// </summary>
      public bool ValidateLicenseText(string fullLicense)
      {
         return CheckLicences(fullLicense, null, true);
      }

      /// <summary>
      /// Return name of license for provided license id. If the name is not known, the general license name
      /// for the id is used.
      /// </summary>
      /// <param name="licenseId"></param>
      /// <returns></returns>
      public string GetLicenseName(int licenseId)
      {
         IDictionary<int, string> names = GetLicenseNames();
         // Ids absent from the activation's own names fall back to the general name defined for
         // the id.
         if (names.ContainsKey(licenseId))
         {
            return names[licenseId];
         }

         return LicenseType.GetLicenseName(licenseId);
      }


      #region Contact private methods and contact of name

      /// <summary>
      /// Pass the machine id to the license activation.
      /// </summary>
      public void SubmitMachineId()
      {
         // Reads LicenseActivation without a null check, so this throws when no activation is
         // held.
         LicenseActivation.SetTimeWhenCheckedLicense(MachineId);
      }

      /// <summary>
      /// Return summary text provided by the license activation.
      /// </summary>
      /// <returns></returns>
      public string GetLicenseSummary()
      {
         // The activation is passed to its own method, so this also needs a non-null activation.
         return LicenseActivation.GetTimeWhenCheckedLicense(LicenseActivation);
      }

      #endregion

      #region Number-to-Name conversion facilities
      /// <summary>
      /// Provide mapping between feature id and name.
      /// </summary>
      /// <param name="x"></param>
      /// <returns></returns>
      private static int NameId(LicenseName x)
      {
         return x.LicenseID;
      }

      /// <summary>
      /// Provide mapping between feature id and name.
      /// </summary>
      /// <param name="x"></param>
      /// <returns></returns>
      private static string NameName(LicenseName x)
      {
         return x.Name;
      }

      #endregion
   }//class LicenseActivationManager
}//namespace
