/*
 * Sets up IIS for a web application once the install is committed: it creates an application pool,
 * assigns the target virtual directory to it and writes a set of image-path app settings into the
 * application's web.config. The pool, virtual directory and site come from the installer context
 * parameters APPPOOL, TARGETVDIR and TARGETSITE. Pool creation first tries the
 * Microsoft.Web.Administration ServerManager. When that returns false, it falls back to the IIS
 * metabase through System.DirectoryServices, and the vdir assignment and site-name lookup also go
 * through the metabase on the server in strServer. Within the committed step, only errors from the
 * first parameter reads and from the vdir assignment reach the caller; the fallback pool creation,
 * the web.config update and the base committed step swallow their failures.
 */
using System;

namespace CustomAction {
    [System.ComponentModel.RunInstallerAttribute(true)]
    public class Installer1 : System.Configuration.Install.Installer {

        #region Private Member Fields

        /// <summary>
        /// Holds designer components; it is disposed only when Dispose runs with disposing set to
        /// true.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private string strServer;
        private string strRootSubPath;
        private string strSchema;

        #endregion End of private member fields

        #region Constructor and Destructor

        /// <summary>
        /// Default contructor
        /// </summary>
        public Installer1() {
            InitializeComponent();
            strServer = "localhost";
            strRootSubPath = "/W3SVC/1/Root";
            strSchema = "IIsWebVirtualDir";
        }

        /// <summary>
        /// Dispose of any remaining resources and other memory usage
        /// </summary>
        /// <param name="disposing"></param>
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing) {
            try {
                // InitializeComponent creates nothing, so components stays null and this check is
                // what keeps the call from failing.
                if (disposing && (this.components != null)) {
                    this.components.Dispose();
                }
            }
            finally {
                // The finally lets the base installer release its resources even when disposing
                // the components throws.
                base.Dispose(disposing);
            }
        }

        #endregion End of constructor and desctructor

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent() {
        }
        #endregion End of Component Designer generated code

        /// <summary>
        /// Adds nothing to the base install; the IIS work is done later in OnCommitted, after the
        /// whole install has been committed.
        /// </summary>
        public override void Install(System.Collections.IDictionary stateSaver) {
            base.Install(stateSaver);
        }

        protected override void OnCommitted(System.Collections.IDictionary savedState) {
            try {
                // A missing APPPOOL parameter gives null here, and the resulting exception is
                // rethrown by the outer catch, so the commit stops before any IIS change.
                string appPoolName = Context.Parameters["APPPOOL"].ToString();
                Microsoft.Web.Administration.ProcessModelIdentityType identityType = Microsoft.Web.Administration.ProcessModelIdentityType.LocalSystem;
                string applicationPoolIdentity = "";
                string password = "";
                string managedRuntimeVersion = "v2.0";
                bool autoStart = true;
                bool enable32BitAppOnWin64 = true;
                Microsoft.Web.Administration.ManagedPipelineMode managedPipelineMode = Microsoft.Web.Administration.ManagedPipelineMode.Classic;
                // These fixed settings go straight to CreateApplicationPool. A private memory of 0
                // leaves that limit at the pool default, and 1740 minutes makes the periodic
                // restart every 29 hours.
                long queueLength = 1000;
                TimeSpan idleTimeout = new TimeSpan(0, 20, 0);
                long periodicRestartPrivateMemory = 0;
                TimeSpan periodicRestartTime = new TimeSpan(0, 1740, 0);
                bool poolCreated = CreateApplicationPool(appPoolName, identityType,
                                        applicationPoolIdentity, password, managedRuntimeVersion, autoStart, enable32BitAppOnWin64,
                                        managedPipelineMode, queueLength, idleTimeout, periodicRestartPrivateMemory, periodicRestartTime);
                // A false result stands for any failure inside CreateApplicationPool, so the
                // metabase route is tried next. Its exceptions are discarded, so the pool may
                // still be absent when the vdir assignment runs.
                if (!poolCreated) {
                    try {
                        CreateAppPool(strServer, appPoolName, "", "", true);
                    }
                    catch (Exception ex) { }
                }
            }
            catch (Exception ex) {
                throw;
            }

            try {
                string target_vdir = Context.Parameters["TARGETVDIR"].ToString();
                string commonVDir = Context.Parameters["COMMONVDIR"].ToString();
                // A missing TARGETVDIR, COMMONVDIR, APPPOOL or TARGETSITE parameter throws in this
                // block, as does a failed assignment, and the exception is rethrown, skipping the
                // web.config update.
                assignApplicationPool(strServer, Context.Parameters["TARGETVDIR"].ToString(),
                    Context.Parameters["APPPOOL"].ToString(), Context.Parameters["TARGETSITE"].ToString());
            }
            catch (Exception ex) {
                throw ex;
            }

            #region Update Web.Config
            try {
                // The site's display name from the metabase is what OpenWebConfiguration takes as
                // the site. Any exception in the lookup or the update is swallowed, so the commit
                // still completes.
                string siteName = GetIISSiteName(strServer, Context.Parameters["TARGETSITE"].ToString());
                UpdateWebConfig(Context.Parameters["TARGETVDIR"].ToString(), siteName);
            }
            catch (Exception ex) { }
            #endregion

            try {
                // Raises the base Committed event; exceptions from its handlers are swallowed
                // here.
                base.OnCommitted(savedState);
            }
            catch (Exception ex) { }
        }

        public override void Commit(System.Collections.IDictionary savedState) {
            try {
                // base.Commit runs the commit sequence, which calls OnCommitted above, so the IIS
                // setup normally happens inside this call.
                base.Commit(savedState);

            }
            catch (Exception ex) {
                // When base.Commit fails, the committed steps are run directly, so pool creation
                // and vdir assignment may run again and meet a pool that already exists. The
                // failure is then passed on to the caller.
                OnCommitted(savedState);
                throw;
            }
        }

        #region Methods

        /// <summary>
        ///  Adds an application pool to the local server.
        /// </summary>
        /// <param name="applicationPoolName">Pool name string</param>
        /// <param name="identityType">pool identity type</param>
        /// <param name="applicationPoolIdentity">user identity</param>
        /// <param name="password">user password</param>
        /// <param name="managedRuntimeVersion">CLR version</param>
        /// <param name="autoStart">start FX on app pool start</param>
        /// <param name="enable32BitAppOnWin64">enable WOW64</param>
        /// <param name="managedPipelineMode">managed or classic</param>
        /// <param name="queueLength">queue length</param>
        /// <param name="idleTimeout">idle timeout</param>
        /// <param name="periodicRestartPrivateMemory">restart time defined in terms of memory</param>
        /// <param name="periodicRestartTime">restart app pool based on timespan</param>
        /// <returns>true if successful, false if error</returns>
        public static bool CreateApplicationPool(string applicationPoolName,
                                                 Microsoft.Web.Administration.ProcessModelIdentityType identityType,
                                                 string applicationPoolIdentity,
                                                 string password,
                                                 string managedRuntimeVersion,
                                                 bool autoStart,
                                                 bool enable32BitAppOnWin64,
                                                 Microsoft.Web.Administration.ManagedPipelineMode managedPipelineMode,
                                                 long queueLength,
                                                 TimeSpan idleTimeout,
                                                 long periodicRestartPrivateMemory,
                                                 TimeSpan periodicRestartTime) {
            // Declared outside the try so the finally can dispose it however the method exits.
            Microsoft.Web.Administration.ServerManager iisManager = null;
            try {
                // Name, identity and password are checked only for a specific-user identity; for
                // other identity types an empty name goes straight to ApplicationPools.Add. These
                // exceptions are thrown inside the try, so they also come back as false.
                if (identityType == Microsoft.Web.Administration.ProcessModelIdentityType.SpecificUser) {
                    if (String.IsNullOrEmpty(applicationPoolName))
                        throw new ArgumentNullException("applicationPoolName", "CreateApplicationPool: applicationPoolName is null or empty.");

                    if (String.IsNullOrEmpty(applicationPoolIdentity))
                        throw new ArgumentNullException("applicationPoolIdentity", "CreateApplicationPool: applicationPoolIdentity is null or empty.");

                    if (String.IsNullOrEmpty(password))
                        throw new ArgumentNullException("password", "CreateApplicationPool: password is null or empty.");
                }

                iisManager = new Microsoft.Web.Administration.ServerManager();
                // Add only stages the pool in the in-memory configuration, and nothing reaches IIS
                // until CommitChanges below. An exception before then therefore leaves the server
                // unchanged.
                Microsoft.Web.Administration.ApplicationPool newAppPool = iisManager.ApplicationPools.Add(applicationPoolName);
                //Configure a few properties on the application pool
                if (identityType == Microsoft.Web.Administration.ProcessModelIdentityType.SpecificUser) {
                    newAppPool.ProcessModel.IdentityType = Microsoft.Web.Administration.ProcessModelIdentityType.SpecificUser;
                    newAppPool.ProcessModel.UserName = applicationPoolIdentity;
                    newAppPool.ProcessModel.Password = password;
                }
                else {
                    newAppPool.ProcessModel.IdentityType = identityType;
                }
                // Each optional setting has a value that leaves the IIS default in place: an empty
                // runtime version, a queue length of zero or less, TimeSpan.MinValue for either
                // time, and zero or less for private memory. With OnCommitted's values, v2.0,
                // 1000, 20 minutes and 29 hours are applied and the memory limit is left alone.
                if (!String.IsNullOrEmpty(managedRuntimeVersion))
                    newAppPool.ManagedRuntimeVersion = managedRuntimeVersion;

                newAppPool.AutoStart = autoStart;
                newAppPool.Enable32BitAppOnWin64 = enable32BitAppOnWin64;
                newAppPool.ManagedPipelineMode = managedPipelineMode;
                if (queueLength > 0)
                    newAppPool.QueueLength = queueLength;

                if (idleTimeout != TimeSpan.MinValue)
                    newAppPool.ProcessModel.IdleTimeout = idleTimeout;

                if (periodicRestartPrivateMemory > 0)
                    newAppPool.Recycling.PeriodicRestart.PrivateMemory = periodicRestartPrivateMemory;

                if (periodicRestartTime != TimeSpan.MinValue)
                    newAppPool.Recycling.PeriodicRestart.Time = periodicRestartTime;

                iisManager.CommitChanges();

            }
            catch (Exception ex) {
                // Every failure, whether in the argument checks, the staging or the commit, is
                // reported only as false and the exception is dropped.
                return false;
            }
            finally {
                if (iisManager != null) {
                    iisManager.Dispose();
                }
            }
            return true;
        }

        /// <summary>
        /// Creates/updates an application pool using COM.
        /// </summary>
        /// <param name="serverName">Target server name, use localhost for local server.</param>
        /// <param name="poolName">New pool name.</param>
        /// <param name="userName">Process identity user.</param>
        /// <param name="password">Process identity password.</param>
        /// <param name="enableRecylce">true to enable reccylcing, otherwise false.</param>
        public static void CreateAppPool(string serverName, string poolName, string userName, string password, bool enableRecylce) {
            System.DirectoryServices.DirectoryEntry iisAppPoolsNode = null;
            System.DirectoryServices.DirectoryEntry appPool = null;
            try {
                iisAppPoolsNode = new System.DirectoryServices.DirectoryEntry("IIS://" + serverName + "/W3SVC/AppPools");
                // Calls the container's ADSI Create method to add an IIsApplicationPool child
                // named poolName.
                appPool = (System.DirectoryServices.DirectoryEntry)iisAppPoolsNode.Invoke("Create", "IIsApplicationPool", poolName);
                // The identity type and auto-start are set the same way for every pool created
                // here.
                appPool.InvokeSet("AppPoolIdentityType", Microsoft.Web.Administration.ProcessModelIdentityType.LocalSystem);
                appPool.InvokeSet("AppPoolAutoStart", true);

                // A PeriodicRestartTime of 0 turns off time-based recycling; when enableRecylce is
                // true the metabase default stays.
                if (!enableRecylce) {
                    appPool.InvokeSet("PeriodicRestartTime", 0);
                }
                // SetInfo saves the new pool object through ADSI, and CommitChanges then flushes
                // any cached property changes on the entry.
                appPool.Invoke("SetInfo");
                appPool.CommitChanges();
            }
            catch (Exception ex) {
                // Errors go back to the caller, after the finally has disposed both entries.
                throw;
            }
            finally {
                if (appPool != null) {
                    appPool.Dispose();
                }
                if (iisAppPoolsNode != null) {
                    iisAppPoolsNode.Dispose();
                }
            }
        }

        /// <summary>
        /// A property to return a DirectoryEntry pointer to the IIS metabase
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("IISVdir")]
        private System.DirectoryServices.DirectoryEntry this[string WebSite, string Vdir, string targetsite] {
            get {
                try {
                    return new System.DirectoryServices.DirectoryEntry(String.Format(
                       "IIS://{0}{2}/Root/{1}", WebSite, Vdir, targetsite.Replace("/LM", "")));
                }
                catch (Exception ex) {
                    // A null result makes the first property access in assignApplicationPool
                    // throw, and that exception is rethrown there.
                    return null;
                }
            }
        }

        private string GetIISSiteName(string WebSite, string targetsite) {
            try {
                using (System.DirectoryServices.DirectoryEntry site = new System.DirectoryServices.DirectoryEntry(
                       String.Format("IIS://{0}{1}", WebSite, targetsite.Replace("/LM", "")))) {
                    // String.Format turns a null ServerComment into an empty string.
                    return (String.Format("{0}", site.Properties["ServerComment"].Value));
                }
            }
            catch (Exception ex) {
                // Any binding or read error also yields an empty string, which UpdateWebConfig
                // then receives as the site.
                return "";
            }
        }

        /// <summary>
        ///   Sets the pool name for a vdir
        /// </summary>
        /// <param name="WebSite">The site to use</param>
        /// <param name="Vdir">The virtual directory you want to change</param>
        /// <param name="appPool">The application pool to assign</param>
        /// <param name="targetsite">The target site to use</param>
        private void assignApplicationPool(string WebSite, string Vdir, string appPool, string targetsite) {
            System.DirectoryServices.DirectoryEntry vDir = null;
            try {
                vDir = this[WebSite, Vdir, targetsite];
                // Only the first value of AppPoolId is read and replaced.
                string strResult = "Changing app pool for " + Vdir + " from " + vDir.Properties["AppPoolId"][0] + " to ";
                vDir.Properties["AppPoolId"][0] = appPool;
                strResult = strResult + vDir.Properties["AppPoolId"][0];
                // CommitChanges writes the new pool id to the metabase; without it the change
                // stays in the entry's cache and is lost on Dispose.
                vDir.CommitChanges();

            }
            catch (Exception ex) {
                // Failures are rethrown after the finally disposes the entry, so OnCommitted stops
                // before the web.config update.
                throw ex;
            }
            finally {
                if (vDir != null) {
                    vDir.Dispose();
                }
            }
        }

        /// <summary>
        /// This method update the Web.Config file if a new site is deployed.
        /// </summary>
        /// <param name="vdir">The Virtual Directory</param>
        /// <param name="site">The site the virtual Directory is on</param>
        private void UpdateWebConfig(string vdir, string site) {
            // Here we provide a code to write the web.config smoothly.
            System.Configuration.Configuration webConfigFile = System.Web.Configuration.WebConfigurationManager.OpenWebConfiguration("/" + vdir + "/", site);
            // Keys and values alternate: each even index is a setting key and the next odd index
            // is its value. The length must stay even, or the appSettingListID + 1 read goes out
            // of range.
            string[] appSettingList = new string[] { "ChangePassword", "~/Images/ChangePassword.gif", "ChangePasswordDisabled", "~/Images/ChangePasswordDisabled.gif", "ConfigurePermissions", "~/Images/ConfigurePermissions.gif", "ConfigurePermissionsDisabled", "~/Images/ConfigurePermissionsDisabled.gif", "ConfigureSettings", "~/Images/ConfigureSettings.gif", "ConfigureSettingsDisabled", "~/Images/ConfigureSettingsDisabled.gif", "ResetPassword", "~/Images/ResetPassword.gif", "ResetPasswordDisabled", "~/Images/ResetPasswordDisabled.gif", "ValidateUser", "~/Images/ValidateUser.gif", "ValidateUserDisabled", "~/Images/ValidateUserDisabled.gif", "ViewLog", "~/Images/ViewLog.gif", "ViewLogDisabled", "~/Images/ViewLog.gif", "Log", "~/Images/Log.gif", "LogDisabled", "~/Images/Log.gif" };
            // Steps by two over the pairs; e.g. at index 0 the key ChangePassword is checked
            // against ~/Images/ChangePassword.gif at index 1.
            for (int appSettingListID = 0; appSettingListID <= appSettingList.Length - 1; appSettingListID += 2) {
                string result = "";
                try {
                    // For a missing key the indexer returns null and .Value throws. The catch
                    // leaves result empty, which matches none of the values, so the key is added.
                    result = webConfigFile.AppSettings.Settings[appSettingList[appSettingListID]].Value;
                }
                catch (Exception ex) { }
                // Keys already holding the expected value are left untouched. Others are removed
                // and re-added, because Add on an existing key appends to its value instead of
                // replacing it.
                if (result != appSettingList[appSettingListID + 1]) {
                    try {
                        webConfigFile.AppSettings.Settings.Remove(appSettingList[appSettingListID]);
                    }
                    catch (Exception ex) { }
                    webConfigFile.AppSettings.Settings.Add(appSettingList[appSettingListID], appSettingList[appSettingListID + 1]);
                }
            }
            // All changes are written by this single Save, so an exception earlier in the loop
            // leaves the file on disk as it was.
            webConfigFile.Save();
        }

        #endregion
    }
}
