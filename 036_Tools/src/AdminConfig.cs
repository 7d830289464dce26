/*
 * Holds per-user console settings that AdminConfigUtility persists as AdminConfig.xml through
 * CacheableXmlFileConfig, which round-trips the object with XmlSerializer. Every public read/write
 * property becomes an XML element. On read, the serializer first runs the parameterless
 * constructor, so any element missing from the file keeps the value set there.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Diagnostics.CodeAnalysis;


/// <remarks/>
[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Compatibility", "CA1506:AvoidExcessiveClassCoupling")]
[Serializable]
public class AdminConfig
{

    private string versionField;

    private string lastUsedProfileField;

    private string lastUsedThemeField;

    private string lastUsedStateField;

    private string logFilePathField;

    private FormSettings mainWindowSettingsField;

    private bool devHealthAnalysisEnabledField;

    /// <summary>
    /// AppState has no DefaultValue attribute, so it is always written, including its initial 0.
    /// </summary>
    private int appStateField;

    /// <summary>
    /// XmlSerializer needs this public parameterless constructor. CacheableXmlFileConfig also calls
    /// it through new T() to build the default it returns when the file does not exist.
    /// </summary>
    public AdminConfig()
    {
        this.versionField = "1.0";
        // XmlSerializer skips writing DevHealthAnalysisEnabled when it equals its DefaultValue of
        // false. A file without that element then reads back as whatever this constructor sets, so
        // the two values must stay equal.
        this.devHealthAnalysisEnabledField = false;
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
    public string LastUsedProfile
    {
        get
        {
            return this.lastUsedProfileField;
        }
        set
        {
            this.lastUsedProfileField = value;
        }
    }

    /// <remarks/>
    public string LastUsedTheme
    {
        get
        {
            return this.lastUsedThemeField;
        }
        set
        {
            this.lastUsedThemeField = value;
        }
    }

    /// <remarks/>
    public string LastUsedState
    {
        get
        {
            return this.lastUsedStateField;
        }
        set
        {
            this.lastUsedStateField = value;
        }
    }

    /// <remarks/>
    public string LogFilePath
    {
        get
        {
            return this.logFilePathField;
        }
        set
        {
            this.logFilePathField = value;
        }
    }

    /// <remarks/>
    public FormSettings MainWindowSettings
    {
        get
        {
            return this.mainWindowSettingsField;
        }
        set
        {
            this.mainWindowSettingsField = value;
        }
    }

    /// <remarks/>
    [System.ComponentModel.DefaultValueAttribute(false)]
    public bool DevHealthAnalysisEnabled
    {
        get
        {
            return this.devHealthAnalysisEnabledField;
        }
        set
        {
            this.devHealthAnalysisEnabledField = value;
        }
    }

    /// <remarks/>
    public int AppState
    {
        get
        {
            return this.appStateField;
        }
        set
        {
            this.appStateField = value;
        }
    }
}
