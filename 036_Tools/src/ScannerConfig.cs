/*
 * Holds the per-user scanner settings that ScannerConfigUtility reads and writes as
 * ScannerConfig.xml through CacheableXmlFileConfig and XmlSerializer; when that file is absent,
 * callers receive the defaults set in the constructor.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Diagnostics.CodeAnalysis;


/// <remarks/>
[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Compatibility", "CA1062")]
[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA2227")]
[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
[Serializable]
public class ScannerConfig
{

    private string versionField;

    private bool certifiedField;

    private bool configuredField;

    private string manufacturerSelectedField;

    /// <summary>
    /// Each DefaultValue attribute below matches the value set here. XmlSerializer omits elements
    /// equal to their DefaultValue, and an omitted element reads back as this constructor's value,
    /// so a fresh object serializes only Version and still round-trips unchanged. Changing one side
    /// without the other would make saved values read back differently.
    /// </summary>
    public ScannerConfig()
    {
        this.versionField = "1.0";
        this.certifiedField = true;
        this.configuredField = false;
        this.manufacturerSelectedField = "";
    }

    /// <remarks/>
    public string Version
    {
        get
        {
            return this.versionField;
        }
        set
        {
            this.versionField = value;
        }
    }

    /// <remarks/>
    [System.ComponentModel.DefaultValueAttribute(true)]
    public bool Certified
    {
        get
        {
            return this.certifiedField;
        }
        set
        {
            this.certifiedField = value;
        }
    }

    /// <remarks/>
    [System.ComponentModel.DefaultValueAttribute(false)]
    public bool Configured
    {
        get
        {
            return this.configuredField;
        }
        set
        {
            this.configuredField = value;
        }
    }

    /// <remarks/>
    [System.ComponentModel.DefaultValueAttribute("")]
    public string ManufacturerSelected
    {
        get
        {
            return this.manufacturerSelectedField;
        }
        set
        {
            this.manufacturerSelectedField = value;
        }
    }
}
