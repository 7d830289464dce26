namespace Galtarix.Licensing
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Galtarix.Licensing.Activation.Constants;
    using Galtarix.Licensing.Activation.LicenseTypes;

    /// <summary>
    /// Holds the license lines parsed from an activation code.
    /// </summary>
    internal class LicenseSet
    {
        #region Fields and Auto-Properties
        /// <summary>
        /// Any of these characters ends a line, and the same set is used again in VerifySignature
        /// to find trailing lines after the signed part.
        /// </summary>
        private static readonly char[] LineSeparators = "ᒤᑶᑳ".ToCharArray();
        private readonly string activationCode;
        private readonly IList<LicenseType> licenseLines = new List<LicenseType>();
        #endregion

        #region Public Methods

        /// <summary>
        /// Parse the activation code into its license lines and apply any name overrides.
        /// </summary>
        /// <param name="activationCode">The activation code to parse.</param>
        /// <param name="overrideNames">Names to use instead of the default names, keyed by license ID.</param>
        public LicenseSet(string activationCode, IDictionary<int, string> overrideNames)
        {
            this.activationCode = activationCode;
            if (activationCode != null)
            {
                // Empty entries are dropped, so consecutive separators or a leading or trailing
                // separator produce no empty license lines.
                string[] lines = activationCode.Split(LineSeparators, StringSplitOptions.RemoveEmptyEntries);
                foreach (string line in lines)
                {
                    LicenseType license = LicenseType.GetLicenseType(line);
                    this.licenseLines.Add(license);
                }
            }

            if (overrideNames != null)
            {
                // Every parsed line whose ID is a key gets the override, including LicenseName
                // lines, unlike SetLicenseName, which filters them out.
                foreach (LicenseType license in this.licenseLines.Where(l => overrideNames.ContainsKey(l.LicenseID)))
                {
                    license.Name = overrideNames[license.LicenseID];
                }
            }
        }

        /// <summary>
        /// Used to encapsulate this into a state that can be used for other purposes
        /// And remove the need for the global state variable.
        /// </summary>
        internal LicenseSet(LicenseSet existing)
        {
            // A null source leaves the activation code null and the line list empty.
            if (existing == null)
            {
                return;
            }

            this.activationCode = existing.activationCode;

            // Copying into a new list means adding lines to one set never changes the other. The
            // LicenseType objects themselves are shared, so a rename through one set is seen in
            // both.
            LicenseType[] copy = new LicenseType[existing.licenseLines.Count];
            existing.licenseLines.CopyTo(copy, 0);
            this.licenseLines = copy.ToList();
        }

        /// <summary>
        /// The activation code the license lines were parsed from.
        /// </summary>
        public string ActivationCode
        {
            get
            {
                return this.activationCode;
            }
        }

        /// <summary>
        /// The parsed license lines.
        /// </summary>
        public IEnumerable<LicenseType> LicenseLines
        {
            get
            {
                return this.licenseLines;
            }
        }

        /// <summary>
        /// The number of additional unlocks. Returns zero if there is no unlock line.
        /// </summary>
        public int UnlockNumber
        {
            get
            {
                // SingleOrDefault throws when the set holds more than one DateUnlock line.
                DateUnlock unlock = this.licenseLines.OfType<DateUnlock>().SingleOrDefault();
                if (unlock != null)
                {
                    return unlock.UnlockNumber;
                }

                return 0;
            }
        }

        /// <summary>
        /// Get a licensing string for the license lines.
        /// </summary>
        /// <returns>The string for the true state of the license</returns>
        public string ToLicenseText()
        {
            IEnumerable<LicenseType> array = this.LicenseLines;
            string globalOption = string.Empty;

            // Joins each line's text with no separator between them. With no lines the result is
            // the empty string.
            return array.Aggregate<LicenseType, string>(globalOption, (current, license) => current + license.GetLine());
        }

        /// <summary>
        /// Validate the activation code held by this set. Will throw if it detects an error.
        /// </summary>
        /// <param name="machineId">The machine ID the activation is made for.</param>
        /// <param name="now">The current time.</param>
        public void Activate(string machineId, DateTime now)
        {
            // The signature is checked before anything else, so a tampered code fails as
            // BadSignature and not with a later, more specific error.
            this.VerifySignature();

            if (!this.LicenseLines.OfType<LicenseHeader>().Any())
            {
                throw new LicenseException(this, SALicErrorCodes.NoHeader);
            }

            foreach (LicenseType license in this.LicenseLines)
            {
                license.Validate(now);
            }

            this.ValidateMachineId(machineId);
            // Two or more headers are rejected. This count runs only after every line has
            // validated and the machine ID has matched.
            int additiveCount = this.licenseLines.OfType<LicenseHeader>().Count();

            if (additiveCount > 1)
            {
                throw new LicenseException(this, SALicErrorCodes.AdditiveActivationNotSupported);
            }

            // LicenseName lines are excluded because they reuse the IDs of the lines they rename
            // and would otherwise be counted twice.
            int normalControlCount = this.LicenseLines.Count(l => !(l is LicenseName) && (l.LicenseID == 18 || l.LicenseID == 0));

            if (normalControlCount > 1)
            {
                throw new LicenseException(this, SALicErrorCodes.NoEvalTemp);
            }

            // At least one non-name line with ID 515 must be present, or activation fails as
            // NoFeatures.
            if (!this.LicenseLines.Any(l => !(l is LicenseName) && l.LicenseID == 515))
            {
                throw new LicenseException(this, SALicErrorCodes.NoFeatures, LicenseType.GetLicenseName(SALicenseIds.SoftwareBasedLicensing));
            }
        }

        /// <summary>
        /// Override the product name in activation with something else. This allows the real product name to be shown while
        /// getting generic activation codes.
        /// </summary>
        /// <param name="id">Numeric license code for the name override.</param>
        /// <param name="overrideName">The name you wish to use instead of the default name.</param>
        public void SetLicenseName(int id, string overrideName)
        {
            foreach (LicenseType lt in this.LicenseLines.Where(line => !(line is LicenseName) && line.LicenseID == id))
            {
                lt.Name = overrideName;
            }

            // An existing name line for this ID is updated in place, so repeated calls never add a
            // second LicenseName for the same ID.
            LicenseName ln = this.LicenseLines.OfType<LicenseName>().FirstOrDefault(licenseType => licenseType.LicenseID == id);
            if (ln != null)
            {
                ln.Update(overrideName, true);
            }
            else
            {
                this.licenseLines.Add(new LicenseName(id, true, overrideName));
            }
        }

        /// <summary>
        /// For activations, make sure the machine ID does not already have a code.
        /// </summary>
        /// <param name="machineId">The string value of the machine ID to check against.</param>
        public void ValidateMachineId(string machineId)
        {
            MachineIdLicense machineLicense = this.LicenseLines.OfType<MachineIdLicense>().FirstOrDefault();
            // Only the first machine ID line is checked, with case ignored. A set with no such
            // line passes for any machine ID.
            if (machineLicense != null && !machineLicense.MachineID.Equals(machineId, StringComparison.OrdinalIgnoreCase))
            {
                throw new LicenseException(this, SALicErrorCodes.AlreadyActivated);
            }
        }

        /// <summary>
        /// Check the evaluation licenses to make sure they are valid.
        /// </summary>
        /// <param name="now">Current date/time value</param>
        public void ValidateEvaluation(DateTime now)
        {
            foreach (EvaluationLicense eval in this.LicenseLines.OfType<EvaluationLicense>())
            {
                eval.Validate(now);
            }
        }

        /// <summary>
        /// Get a warning for the evaluation license that expires first.
        /// </summary>
        /// <param name="now">Current time to base evaluation codes in.</param>
        /// <returns>String indicating the people have a soon to be expiring evaluation code.</returns>
        public string GetExpirationWarning(DateTime now)
        {
            // Validation runs first, so an already expired evaluation throws instead of returning
            // a warning.
            this.ValidateEvaluation(now);
            EvaluationLicense minDate = null;
            foreach (EvaluationLicense eval in this.LicenseLines.OfType<EvaluationLicense>())
            {
                // Strict greater-than keeps the first line seen when two evaluations share the
                // earliest date.
                if (minDate == null || minDate.Date > eval.Date)
                {
                    minDate = eval;
                }
            }

            string result = string.Empty;
            if (minDate != null && minDate.ExpiresSoon(now))
            {
                result = string.Format("{0}{1}", LicenseException.GetText(SALicErrorCodes.ExpireSoon), minDate.Date.ToShortDateString());
            }

            return result;
        }

        #endregion

        #region Helper Methods

        private void VerifySignature()
        {
            LicenseChecksum originalSignature = this.LicenseLines.Where(IsChecksum).FirstOrDefault() as LicenseChecksum;
            if (originalSignature == null)
            {
                throw new LicenseException(this, SALicErrorCodes.BadSignature);
            }

            // The signed text runs up to and including the first occurrence of "#<random
            // number>#", which is assumed to sit inside the checksum line.
            string beforeCheck = string.Format("#{0}#", originalSignature.RandomNumber);
            int indexFix = this.ActivationCode.IndexOf(beforeCheck, StringComparison.Ordinal);
            // If the marker is missing, IndexOf returns -1 and the prefix length becomes the
            // marker length minus one, not an error.
            string confirm = this.ActivationCode.Substring(0, indexFix + beforeCheck.Length);
            bool temp = SignatureVerifier.Verify(confirm, originalSignature.Signature, originalSignature.RandomNumber);

            if (!temp)
            {
                throw new LicenseException(this, SALicErrorCodes.BadSignature);
            }

            string remainder = this.ActivationCode.Substring(confirm.Length);
            int nextLine = remainder.IndexOfAny(LineSeparators);
            // Anything after the checksum that still splits into a non-empty line is unsigned
            // text, so it fails as BadSignature. Trailing separators alone are allowed.
            if (nextLine >= 0 && remainder.Substring(nextLine).Split(LineSeparators, StringSplitOptions.RemoveEmptyEntries).Length > 0)
            {
                throw new LicenseException(this, SALicErrorCodes.BadSignature);
            }
        }
        #endregion

        #region Local Constant Filter

        /// <summary>
        /// Filters the checksum line out of the license lines.
        /// </summary>
        /// <param name="line">Each license type in turn.</param>
        /// <returns>True if it should be filtered.</returns>
        private static bool IsChecksum(LicenseType line)
        {
            return line is LicenseChecksum;
        }
        #endregion
    }
}
