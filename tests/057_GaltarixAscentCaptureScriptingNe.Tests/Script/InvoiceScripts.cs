// A user's scripts, as the script generator's projects hold them: a document, a folder, a field
// and a recognition script on the managed scripting API.
using System;
using System.Globalization;
using Galtarix.AscentCapture.NetScripting;

namespace InvoiceScripts
{
    /// <summary>
    /// The host reports this attribute's value through SuppressFieldEventsOnDocClose once the
    /// script is loaded.
    /// </summary>
    [SuppressFieldEventsOnDocClose(true)]
    public class Invoice : DocumentValidationScript
    {
        /// <summary>
        /// Each variable names its index field in the attribute, and the handlers below carry the
        /// variable's name before the event's, as in Amount_PostField.
        /// </summary>
        [IndexFieldVariable("Invoice Number")]
        FieldScript Invoice_Number;
        [IndexFieldVariable("Amount")]
        FieldScript Amount;
        [IndexFieldVariable("Price")]
        FieldScript Price;

        public Invoice(bool bIsValidation, string strUserID, string strLocaleName)
            : base(bIsValidation, strUserID, strLocaleName)
        {
            // An empty user ID stops batch loading with a fatal error, which the host turns into a
            // COMException carrying this message.
            BatchLoading += (s, e) =>
            {
                if (string.IsNullOrEmpty(m_strUserID))
                    throw new FatalErrorException("No user logged on");
                Console.WriteLine("batch loaded for " + m_strUserID);
            };
            BatchUnloading += (s, e) => Console.WriteLine("batch unloaded");
            // Documents already processed are saved and skipped.
            DocumentPreProcessing += (s, e) => e.SaveAndSkip = e.AlreadyProcessed;
            DocumentPostProcessing += (s, e) =>
            {
                // Only accepted data stamps the user ID into Checked By.
                if (e.DataAccepted)
                    e.Document.IndexFields["Checked By"].Value = m_strUserID;
            };
        }

        /// <summary>
        /// Invariant culture with NumberStyles.Number accepts thousands separators: "1,234.5" shows
        /// as "1234.50". Text that doesn't parse is shown as it is.
        /// </summary>
        void Amount_FormatField(object sender, FormatFieldEventArgs e)
        {
            if (decimal.TryParse(e.DisplayValue, NumberStyles.Number, CultureInfo.InvariantCulture, out decimal d))
                e.DisplayValue = d.ToString("0.00", CultureInfo.InvariantCulture);
        }

        void Amount_PreField(object sender, PreFieldEventArgs e)
        {
            // A field that already holds any value is saved and skipped; only an empty one waits
            // for input.
            if (e.IndexField.Value != "")
                e.SkipMode = PreFieldEventArgs.SkipModeEnum.SaveAndSkipField;
        }

        void Amount_PostField(object sender, PostFieldEventArgs e)
        {
            // Non-numbers and negatives such as "-5" raise a validation error tied to this field.
            // Otherwise the value is stored in two-decimal form, so "1234.5" is kept as "1234.50".
            if (!decimal.TryParse(e.EnteredValue, NumberStyles.Number, CultureInfo.InvariantCulture, out decimal d) || d < 0)
                throw new ValidationErrorException("Amount must be a number of 0 or more", e.IndexField);
            e.IndexField.Value = d.ToString("0.00", CultureInfo.InvariantCulture);
        }

        void Invoice_Number_PreField(object sender, PreFieldEventArgs e)
        {
            // A number of COPY saves the document and skips all its remaining fields.
            if (e.IndexField.Value == "COPY")
                e.SkipMode = PreFieldEventArgs.SkipModeEnum.SaveAndSkipAll;
        }

        void Invoice_Number_PostField(object sender, PostFieldEventArgs e)
        {
            // The prefix check is case-sensitive, so "inv-1" is rejected just like "ORDER-7", and
            // the document is skipped.
            if (!e.EnteredValue.StartsWith("INV-"))
                throw new RejectAndSkipDocumentException("Not an invoice: " + e.EnteredValue);
        }

        void Price_PostField(object sender, PostFieldEventArgs e)
        {
            // Only the format is checked; unlike Amount, the entered text is not rewritten.
            if (!decimal.TryParse(e.EnteredValue, NumberStyles.Number, CultureInfo.InvariantCulture, out _))
                throw new ValidationErrorException("Price must be a number", e.IndexField);
        }
    }

    public class Box : FolderValidationScript
    {
        [IndexFieldVariable("Box Number")]
        FieldScript Box_Number;

        public Box(bool bIsValidation, string strUserID, string strLocaleName)
            : base(bIsValidation, strUserID, strLocaleName)
        {
            // Folders already processed are saved and skipped.
            FolderPreProcessing += (s, e) => e.SaveAndSkip = e.AlreadyProcessed;
            FolderPostProcessing += (s, e) =>
            {
                // Rejected data throws the same reject exception the document script uses.
                if (!e.DataAccepted)
                    throw new RejectAndSkipDocumentException("Box rejected");
            };
        }

        void Box_Number_FormatField(object sender, FormatFieldEventArgs e)
        {
            // The text is trimmed, then left-padded with zeros to six chars: " 42" shows as
            // "000042". Longer text keeps its length.
            e.DisplayValue = e.DisplayValue.Trim().PadLeft(6, '0');
        }
    }

    /// <summary>The field script of the field type of the operator's name (a batch field).</summary>
    public class OperatorName : FieldScript
    {
        public OperatorName(bool bIsValidation, string strUserID, string strLocaleName)
            : base(bIsValidation, strUserID, strLocaleName)
        {
            // Title case is applied after trimming, so " ab cd " becomes "Ab Cd"; ToTitleCase
            // leaves words in all capitals as they are.
            FormatField += (s, e) => e.DisplayValue = CultureInfo.InvariantCulture.TextInfo.ToTitleCase(e.DisplayValue.Trim());
            PostField += (s, e) =>
            {
                // A blank or whitespace-only name fails validation. No field is passed, so the
                // host reports an empty field name.
                if (e.EnteredValue.Trim() == "")
                    throw new ValidationErrorException("The operator's name is required");
            };
        }
    }

    public class Zone : RecognitionScript
    {
        public Zone()
        {
            // The engine is asked to supply the zone's image file.
            BatchLoading += (s, e) => e.ImageFileRequired = true;
            RecognitionPreProcessing += (s, e) =>
            {
                // An empty search text skips recognition and saves the value "none".
                if (e.SearchText == "")
                {
                    e.SaveAndSkip = true;
                    e.Value = "none";
                }
            };
            RecognitionPostProcessing += (s, e) =>
            {
                // Surrounding spaces are trimmed before the number check. A value that isn't a
                // whole number has its confidence halved with integer division: 80 becomes 40, and
                // so does 81.
                e.Value = e.Value.Trim();
                if (!long.TryParse(e.Value, out _))
                    e.Confidence /= 2;
            };
        }
    }
}
