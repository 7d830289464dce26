/*
 * Text boxes bound to a string RD variable. Values coming from RD are shown through
 * FormatTextContent. The Int and Double variants parse the text, check it against inclusive bounds
 * before sending it to RD, and validate and normalize what the user types. Parse failures are
 * caught in validation, formatting and sending, but not in PropertyToRDValueOb.
 */
using System;

using Autodesk.RasterDesign.ApplicationServices;

using Autodesk.RasterDesign.Constants;

namespace Autodesk.RasterDesign.Ribbon
{
    public class RDTextBoxCont: RDRibbonItem_ValueString
    {

        public override void CopyFrom(Autodesk.Windows.RibbonItem source)
        {
            base.CopyFrom(source);
            
        }
        /// <summary>
        /// Calls ToString on the value, so a null value throws.
        /// </summary>
        public override object RDValueToPropertyOb(object ob)
        {
            return FormatTextContent(ob.ToString());
        }
        
        /// <summary>
        /// The base accepts any text; the numeric subclasses override this check.
        /// </summary>
        public virtual bool ValidateTextContent(string sValue)
        {
            return true;
        }

        public virtual string FormatTextContent(string sValue)
        {
            return sValue;
        }
        
             
        
    }

    

    public class RDTextBoxCont_Int : RDTextBoxCont
    {
        /// <summary>
        /// Copies the bounds after the base copy. The source must be an RDTextBoxCont_Int, or
        /// tmpSource is null and this throws.
        /// </summary>
        public override void CopyFrom(Autodesk.Windows.RibbonItem source)
        {
            base.CopyFrom(source);
            RDTextBoxCont_Int tmpSource = source as RDTextBoxCont_Int;
            this.MaxInputValue = tmpSource.MaxInputValue;
            this.MinInputValue = tmpSource.MinInputValue;
            
        }

        /// <summary>
        /// The default bounds are the whole int range, so any text that parses as an int passes.
        /// </summary>
        public int MinInputValueProperty = int.MinValue;
        public int MaxInputValueProperty = int.MaxValue;

        public int MaxInputValue
        {
            get
            {
                return this.MaxInputValueProperty;
            }
            set
            {
                this.MaxInputValueProperty = value;
            }
        }

        public int MinInputValue
        {
            get
            {
                return this.MinInputValueProperty;
            }
            set
            {
                this.MinInputValueProperty = value;
            }
        }
        /// <summary>
        /// Throws on text that is not an int.
        /// </summary>
        public override object PropertyToRDValueOb(object ob)
        {
            return int.Parse((string)ob);
        }

        /// <summary>
        /// Out-of-range or unparsable text is dropped silently and nothing is sent. The base
        /// receives the original string, not the parsed int. Example: with bounds 1 to 10, "10" is
        /// sent and "11" is not.
        /// </summary>
        public override void SetUIPropertyToRD(string varName, object value)
        {
            try
            {
                int cmdValue = int.Parse((string)value);
                if (cmdValue <= this.MaxInputValue && cmdValue >= this.MinInputValue)
                {
                    base.SetUIPropertyToRD(varName, value);
                }
            }
            catch (Exception)
            {
            }
        }
        public override bool ValidateTextContent(string sValue)
        {
            try
            {
                int cmdValue = int.Parse(sValue);
                if (cmdValue <= this.MaxInputValue && cmdValue >= this.MinInputValue)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Normalizes the text, so "007" becomes "7". Unparsable text is returned unchanged.
        /// </summary>
        public override string FormatTextContent(string sValue)
        {
            try
            {
                int cmdValue = int.Parse(sValue);
                return cmdValue.ToString();

            }
            catch (Exception)
            {
                return sValue;
            }
        }
    }


    public class RDTextBoxCont_Double : RDTextBoxCont
    {
        public override void CopyFrom(Autodesk.Windows.RibbonItem source)
        {
            base.CopyFrom(source);
            // The source must be an RDTextBoxCont_Double, or tmpSource is null and the copy
            // throws.
            RDTextBoxCont_Double tmpSource = source as RDTextBoxCont_Double;
            this.MaxInputValue = tmpSource.MaxInputValue;
            this.MinInputValue = tmpSource.MinInputValue;
        }
        
        /// <summary>
        /// double.MinValue is the most negative double, so by default every finite parsed value is
        /// in range.
        /// </summary>
        public double MinInputValueProperty = double.MinValue;
        public double MaxInputValueProperty = double.MaxValue;

        public double MaxInputValue
        {
            get
            {
                return this.MaxInputValueProperty;
            }
            set
            {
                this.MaxInputValueProperty = value;
            }
        }

        public double MinInputValue
        {
            get
            {
                return this.MinInputValueProperty;
            }
            set
            {
                this.MinInputValueProperty = value;
            }
        }
        /// <summary>
        /// Throws on text that is not a number in the current culture.
        /// </summary>
        public override object PropertyToRDValueOb(object ob)
        {
            return double.Parse((string)ob);
        }

        /// <summary>
        /// Follows the same rule as the int variant, with the bounds compared as doubles.
        /// </summary>
        public override void SetUIPropertyToRD(string varName, object value)
        {
            try
            {
                double cmdValue = double.Parse((string)value);
                if (cmdValue <= this.MaxInputValue && cmdValue >= this.MinInputValue)
                {
                    base.SetUIPropertyToRD(varName, value);
                }
            }
            catch (Exception)
            {
            }
        }
        public override bool ValidateTextContent(string sValue)
        {
            try
            {
                double cmdValue = double.Parse(sValue);
                if (cmdValue <= this.MaxInputValue && cmdValue >= this.MinInputValue)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Always shows four decimals: "2.5" becomes "2.5000" and "1.23456" becomes "1.2346". Both
        /// parsing and formatting use the current culture.
        /// </summary>
        public override string FormatTextContent(string sValue)
        {
            try
            {
                double cmdValue = double.Parse(sValue);
                return string.Format("{0:0.0000}", cmdValue);

            }
            catch (Exception)
            {
                return sValue;
            }
        }

    }

    
}
