/*
 * Holds identity and location data for a reporting session and mirrors it into a reporting
 * session-info object when reporting is globally enabled. The constructor decides whether that
 * object is created. After that, the site, station, module and user setters write to both the
 * object and a local copy, while getters return the local copy. ReportingEnabled can be true only
 * when the object exists, and RuntimeSession.OpenSession reads both the object and the flag. The
 * audit, Windows user and machine properties are kept only in this class's fields and are not
 * written to the reporting object.
 */
using Galtarix.Capture.Reporting.Interfaces;
using System;
using Environment = System.Environment;

namespace Galtarix.Capture.Reporting
{
  

  public class SessionInfo : ISessionInfo
  {
    /// <summary>
    /// Null when the global reporting check failed at construction; every mirrored setter checks
    /// it.
    /// </summary>
    internal Galtarix.Reporting.Integration.ISessionInfo Implementation;

#region
    private bool m_bReportingEnabled = false;
    private bool m_bIsInteractive;

    private bool m_bAuditEnabled = false;
    private int m_lSiteId = 0;
    private String m_sSiteName = null;
    private String m_sStation = null;
    private String m_sModuleId = null;
    private String m_sModuleName = null;
    private String m_sUserId = null;
    private String m_sUserName = null;

    /// <summary>
    /// These four are static, so a value set through any SessionInfo instance is seen by all
    /// instances.
    /// </summary>
    private static String m_sWindowsUserID = null;
    private static String m_sWindowsUserName = null;
    private static String m_sMachineName = null;
    private static String m_sMachineAddress = null;

    public bool ReportingEnabled
    { 
        get
        {
          // With no reporting object, the flag reads false and setting it is ignored, so a true
          // value always means the reporting object exists.
          if (Implementation == null) return false;
          return m_bReportingEnabled;
        }
        set
        {
          if (Implementation != null)
          {
            m_bReportingEnabled = value;
          }
        }
    }

    public bool IsInteractive
    {
      get
      {
        return m_bIsInteractive;
      }
      set
      {
        m_bIsInteractive = value;
      }
    }

    public SessionInfo()
    {
      // The reporting object is created here only when the global check passes, and
      // ReportingEnabled then starts true.
      if (Global.ReportingEnabled())
      {
        Implementation = Galtarix.Reporting.Integration.Reporting.CreateSessionInfo();
        ReportingEnabled = true;
      }
      else
      {
        ReportingEnabled = false;
      }
      
      // Defaults to whether the process runs in an interactive user session; RuntimeSession copies
      // this into the session type's attended flag.
      IsInteractive = Environment.UserInteractive;
    }

    public Int32 SiteId
    {
        get
        {
          return m_lSiteId;
        }
        set
        {
          if (Implementation != null)
          {
            // The reporting object gets the value first, and the local copy is set in every case,
            // so the getter still works with reporting off.
            Implementation.SiteId = value;
          }
          m_lSiteId = value;
        }
    }

    public String SiteName
    {
        get
        {
          return m_sSiteName;
        }
        set
        {
          if (Implementation != null)
          {
            Implementation.SiteName = value;
          }
          m_sSiteName = value;
        }
    }

    public String Station
    {
        get
        {
          return m_sStation;
        }
        set
        {
          if (Implementation != null)
          {
            Implementation.Station = value;
          }
          m_sStation = value;
        }
    }
    
    public String ModuleId
    {
        get
        {
          return m_sModuleId;
        }
        set
        {
          if (Implementation != null)
          {
            Implementation.ModuleId = value;
          }
          m_sModuleId = value;
        }
    }

    public String ModuleName
    {
        get
        {
          return m_sModuleName;
        }
        set
        {
          if (Implementation != null)
          {
            Implementation.ModuleName = value;
          }
          m_sModuleName = value;
        }
    }

    public String UserId
    {
        get
        {
          return m_sUserId;
        }
        set
        {
          if (Implementation != null)
          {
            Implementation.UserId = value;
          }
          m_sUserId = value;
        }
    }

    public String UserName
    {
        get
        {
          return m_sUserName;
        }
        set
        {
          if (Implementation != null)
          {
            Implementation.UserName = value;
          }
          m_sUserName = value;
        }
    }
    
    // This is a special Session Info member intended for Admin change auditing.
    public bool AuditEnabled
    {
      get
      {
        return m_bAuditEnabled;
      }
      set
      {
        m_bAuditEnabled = value;
      }
    }

    public String WindowsUserID
    {
      get
      {
        return m_sWindowsUserID;
      }
      set
      {
        m_sWindowsUserID = value;
      }
    }

    public String WindowsUserName
    {
      get
      {
        return m_sWindowsUserName;
      }
      set
      {
        m_sWindowsUserName = value;
      }
    }

    public String MachineName
    {
      get
      {
        return m_sMachineName;
      }
      set
      {
        m_sMachineName = value;
      }
    }

    public String MachineAddress
    {
      get
      {
        return m_sMachineAddress;
      }
      set
      {
        m_sMachineAddress = value;
      }
    }
#endregion
  }
}
