/*
 * Wraps the SharePoint Copy, Lists and Sites SOAP proxies in one connection object used to upload
 * and download files and to query list data. Connect builds the three proxies once, points each at
 * its .asmx endpoint under ServerURL, and gives all three the same timeout and proxy, plus the
 * credentials, cookie or cookie container that DeploymentType selects. The Online path first runs
 * the sign-in routine at the bottom of the class to obtain a cookie string. Most public methods
 * call Connect on demand when the proxies they need are still null, and throw the stored
 * ConnectionError text if it fails. Directory transfers walk files or library nodes one at a time,
 * raising ActionOccurred before each file and handing it to DownloadFile or UploadFile, while the
 * list methods turn Lists.asmx XML replies into strings, dictionaries, field elements or
 * DocumentLibraryNode collections.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml;
using System.Net;
using System.Text;
using System.ComponentModel;
using System.Collections.Generic;
using GarbeNix.TaskFactory.ConnectionManagers.CopyService;
using GarbeNix.TaskFactory.ConnectionManagers.WebService;
using GarbeNix.TaskFactory.ConnectionManagers.Properties;

namespace GarbeNix.TaskFactory.ConnectionManagers.Sharepoint
{
    /// <summary>
    /// Holds one set of proxies per instance. Settings changed after Connect take effect only when
    /// Connect runs again, because the on-demand checks only test whether the proxies are null.
    /// </summary>
    public class SharePointConnection
    {
        public delegate void ActionOccurredEventHandler(object sender, DocumentActionEventArgs e);

        /// <summary>
        /// Raised with a progress message before each file transfer in UploadDirectory and
        /// DownloadSubFolder; calling DownloadFile or UploadFile directly raises nothing.
        /// </summary>
        public event ActionOccurredEventHandler ActionOccurred;

        /// <summary>
        /// Does nothing when no handler is subscribed. Being virtual, it lets a subclass intercept
        /// the progress messages.
        /// </summary>
        protected virtual void OnActionOccurred(DocumentActionEventArgs args)
        {
            if (ActionOccurred != null)
            {
                ActionOccurred(this, args);
            }
        }

        /// <summary>
        /// Selects the credential branch Connect uses for a named user. With an empty
        /// ServerUserName the current user's credentials are used whatever the type, and Unknown
        /// matches no branch, so no credentials are set for it.
        /// </summary>
        public enum SharepointDeploymentType
        {
            Premise = 0,
            Online = 1,
            [Description("Claims Based Authentication")]
            ClaimsBasedAuthentication = 2,
            Unknown = -1
        }

        /// <summary>
        /// Check-in type strings passed as the last argument of Lists.CheckInFile. UploadFile sends
        /// MinorCheckin, and GetFilesAndFoldersInListWithFilterFolder also reuses it as the default
        /// DocIcon value.
        /// </summary>
        public const string OverwriteFileCheckIn = "2";
        public const string MinorCheckin = "0";

        /// <summary>
        /// The three proxies are null until the first Connect and are reused afterwards. The Lists
        /// proxy also serves check-in, check-out and the connection test.
        /// </summary>
        private WebService.Lists _document;
        private WebService.Sites _site;
        private CopyService.Copy _service;
        /// <summary>
        /// Message of the last exception caught by Connect. It stays empty until a Connect fails,
        /// and a later successful Connect does not clear it.
        /// </summary>
        private string _connectionError = String.Empty;

        /// <summary>
        /// Reads the Type attribute of a SharePoint Field element and sets the ref outputs. Every
        /// output is reset first, and precision, termsLength and scale always end as zero. A Field
        /// without a Type attribute makes the indexer return null, and the .Value access then
        /// throws.
        /// </summary>
        internal static void GetSqlDataTypeFromSharePointType(XmlElement node, ref Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType sqlDataType, ref int length, ref int precision, ref int termsLength, ref int scale)
        {
            sqlDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR;
            length = 0;
            precision = 0;
            termsLength = 0;
            scale = 0;
            string fieldType = node.Attributes["Type"].Value;
            switch (fieldType)
            {
                case "Boolean":
                    sqlDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL;
                    break;
                case "DateTime":
                    sqlDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP;
                    break;
                case "Currency":
                // Currency and Number both map to DT_R8, with length left at 0.
                case "Number":
                    sqlDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8;
                    break;
                case "Counter":
                    sqlDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4;
                    break;
                // Any other type falls through to DT_WSTR. Type='Text' with MaxLength='255' gives
                // length 255, and a field without MaxLength gets 4000. A non-numeric MaxLength
                // makes Convert.ToInt32 throw FormatException.
                default:
                    if (node.HasAttribute("MaxLength"))
                    {
                        length = Convert.ToInt32(node.Attributes["MaxLength"].Value);
                    }
                    else
                    {
                        length = 4000;
                    }
                    break;
            }
        }

        /// <summary>
        /// Scheme and authority of ServerURL. Connect sets it, and downloads prefix it to the
        /// server-relative node URLs.
        /// </summary>
        public string BaseURL { get; set; }
        public string ServerURL { get; set; }
        public string ServerUserName { get; set; }
        public string ServerPassword { get; set; }
        /// <summary>
        /// Seconds; Connect multiplies it by 1000 for the proxies' millisecond Timeout.
        /// </summary>
        public int ServerTimeout { get; set; }
        /// <summary>
        /// The constructor does not set it, so it defaults to Premise, the enum's zero value.
        /// </summary>
        public SharepointDeploymentType DeploymentType { get; set; }
        public bool UseProxy { get; set; }
        public string ProxyServer { get; set; }
        public string ProxyUserName { get; set; }
        public string ProxyPassword { get; set; }
        public int ProxyPort { get; set; }

        /// <summary>
        /// Strings start empty rather than null, so the IsNullOrEmpty checks and the string
        /// formatting in Connect always see a value. UseProxy starts false and ProxyPort at 0.
        /// </summary>
        public SharePointConnection()
        {
            this.ServerTimeout = 60;
            this.ServerURL = String.Empty;
            this.ServerUserName = String.Empty;
            this.ServerPassword = String.Empty;
            this.ProxyServer = String.Empty;
            this.ProxyUserName = String.Empty;
            this.ProxyPassword = String.Empty;
            this.BaseURL = String.Empty;
        }

        /// <summary>
        /// Returns true only after a GetListCollection round trip succeeds. Any exception, whether
        /// from a bad URL, a failed sign-in or the test call, is caught; its message is stored in
        /// ConnectionError and false is returned. Calling it again reconfigures the existing
        /// proxies instead of creating new ones.
        /// </summary>
        public bool Connect()
        {
            if (_service == null)
            {
                _service = new CopyService.Copy();
            }

            if (_document == null)
            {
                _document = new WebService.Lists();
            }

            if (_site == null)
            {
                _site = new WebService.Sites();
            }

            try
            {
                var uri = new Uri(ServerURL);
                BaseURL = uri.GetLeftPart(UriPartial.Authority);
                // Endpoints are built by plain concatenation, so a ServerURL ending in '/'
                // produces a double slash before _vti_bin.
                _service.Url = String.Format("{0}/_vti_bin/copy.asmx", ServerURL);
                _document.Url = String.Format("{0}/_vti_bin/Lists.asmx", ServerURL);
                _site.Url = String.Format("{0}/_vti_bin/Sites.asmx", ServerURL);
                // With the default of 60 seconds, each proxy gets 60000 ms.
                _service.Timeout = Convert.ToInt32(ServerTimeout) * 1000;
                _document.Timeout = Convert.ToInt32(ServerTimeout) * 1000;
                _site.Timeout = Convert.ToInt32(ServerTimeout) * 1000;
                _service.PreAuthenticate = true;
                _document.PreAuthenticate = true;
                _site.PreAuthenticate = true;
                System.Net.WebProxy proxy = null;

                if (UseProxy)
                {
                    // The proxy is only created here. It is assigned to the three services near
                    // the end, after credentials are set, and the claims branch also hands it to
                    // the authentication service before logging in.
                    proxy = new WebProxy(ProxyServer, ProxyPort);

                    if (!String.IsNullOrEmpty(ProxyUserName))
                    {
                        proxy.Credentials = new NetworkCredential(ProxyUserName, ProxyPassword);
                    }

                    // This check sits inside the UseProxy block, so UseClaimsHeader is set only
                    // when a proxy is configured.
                    if (DeploymentType == SharepointDeploymentType.ClaimsBasedAuthentication)
                    {
                        _service.UseClaimsHeader = true;
                        _document.UseClaimsHeader = true;
                        _site.UseClaimsHeader = true;
                    }
                }
                //determine if we're using default credentials
                //or if we have specific login for SharePoint
                if (String.IsNullOrEmpty(ServerUserName))
                {
                    //not provided - use current user credentials
                    _service.UseDefaultCredentials = true;
                    _document.UseDefaultCredentials = true;
                    _site.UseDefaultCredentials = true;
                }
                else
                {
                    if (DeploymentType == SharepointDeploymentType.Premise)
                    {
                        //log into on premise (2007,2010 or 2013) SharePoint server
                        //have user, password in additon to optional domain
                        if (ServerUserName.Contains("\\"))
                        {
                            var na = ServerUserName.Split(new[] { "\\" }, StringSplitOptions.None);
                            // Each proxy gets its own NetworkCredential instance holding the same
                            // values.
                            _service.Credentials = new NetworkCredential(na[1], ServerPassword, na[0]);
                            _document.Credentials = new NetworkCredential(na[1], ServerPassword, na[0]);
                            _site.Credentials = new NetworkCredential(na[1], ServerPassword, na[0]);
                        }
                        else
                        {
                            _service.Credentials = new NetworkCredential(ServerUserName, ServerPassword);
                            _document.Credentials = new NetworkCredential(ServerUserName, ServerPassword);
                            _site.Credentials = new NetworkCredential(ServerUserName, ServerPassword);
                        }
                    }
                    else if (DeploymentType == SharepointDeploymentType.Online)
                    {
                        //Microsoft 365 connection
                        //trying to auth thru Office365
                        var cookie = SignIn();
                        // SignIn runs the whole sign-in exchange synchronously and returns the
                        // combined cookie string. Its exceptions reach the catch in this method.
                        _service.Cookie = cookie;
                        _document.Cookie = cookie;
                        _site.Cookie = cookie;
                    }
                    else if (DeploymentType == SharepointDeploymentType.ClaimsBasedAuthentication)
                    {
                        //claims based, we need to connect to a new authenticaton web service
                        AuthenticationService.Authentication auth = new AuthenticationService.Authentication();
                        // The authentication endpoint sits under the same ServerURL as the other
                        // services.
                        auth.Url = string.Format("{0}/_vti_bin/Authentication.asmx", ServerURL);
                        // A fresh container collects the cookies set by the Login reply. On
                        // success this same container object is shared by all three proxies.
                        auth.CookieContainer = new CookieContainer();
                        auth.AllowAutoRedirect = true;

                        if (proxy != null)
                        {
                            auth.Proxy = proxy;
                        }

                        //claims based authentication on premise
                        var loginResult = auth.Login(ServerUserName, ServerPassword);

                        if (loginResult.ErrorCode == AuthenticationService.LoginErrorCode.NoError)
                        {
                            _service.CookieContainer = auth.CookieContainer;
                            _document.CookieContainer = auth.CookieContainer;
                            _site.CookieContainer = auth.CookieContainer;
                        }
                        else
                        {
                            // Only these two error codes throw. Any other failing code leaves the
                            // proxies without a cookie container, and the GetListCollection test
                            // below then decides the result.
                            if (loginResult.ErrorCode == AuthenticationService.LoginErrorCode.PasswordNotMatch)
                            {
                                throw new Exception("Password does not match for claims based authentication");
                            }
                            else if (loginResult.ErrorCode == AuthenticationService.LoginErrorCode.NotInFormsAuthenticationMode)
                            {
                                throw new Exception("This server isn't in forms based authentication");
                            }
                        }
                    }
                }

                // Assigned last so that it applies to all three proxies, whichever credential
                // branch ran.
                if (proxy != null)
                {
                    _service.Proxy = proxy;
                    _document.Proxy = proxy;
                    _site.Proxy = proxy;
                }

                //test connection thru GetListCollection
                var lists = _document.GetListCollection();
                // The list collection itself is discarded; reaching this line means the call
                // succeeded.
                return true;
            }
            catch (Exception ex)
            {
                // Only the message is kept; the exception type and stack trace are dropped.
                _connectionError = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// Uploads the files that match filter directly inside localDirectory; subfolders are not
        /// included. A missing directory throws DirectoryNotFoundException before any upload. An
        /// exception on one file stops the loop, and files uploaded before it stay uploaded.
        /// </summary>
        public void UploadDirectory(string localDirectory, string remotePath, string filter, bool checkInFiles = true)
        {
            if (_service == null)
            {
                // Connect runs only when the Copy proxy has never been created.
                if (!Connect()) throw new Exception(ConnectionError);
            }

            if (!Directory.Exists(localDirectory))
            {
                throw new DirectoryNotFoundException(localDirectory);
            }

            if (string.IsNullOrEmpty(filter))
            {
                filter = "*.*";
            }

            // A null remotePath throws here. 'Shared Documents/Reports' becomes 'Shared
            // Documents/Reports/', so the file 'C:\in\a.csv' is sent to 'Shared
            // Documents/Reports/a.csv'.
            if (!remotePath.EndsWith("/"))
            {
                remotePath += "/";
            }

            // The filter follows Directory.GetFiles wildcard rules; a null or empty filter was
            // already replaced by '*.*'.
            string[] fileList = Directory.GetFiles(localDirectory, filter);

            foreach (string fileName in fileList)
            {
                OnActionOccurred(new DocumentActionEventArgs(string.Format("Uploading file '{0}' to SharePoint '{1}'", fileName, remotePath)));
                UploadFile(fileName, String.Format("{0}{1}", remotePath, Path.GetFileName(fileName)), checkInFiles);
            }
        }

        /// <summary>
        /// Connects on demand, then hands off to the recursive DownloadSubFolder. subFolder selects
        /// the starting folder inside documentsList, and getSubFolders controls recursion.
        /// </summary>
        public void DownloadDirectory(string documentsList, string localPath, string subFolder, bool getSubFolders = false, bool checkOutFiles = true)
        {
            if (_service == null)
            {
                if (!Connect()) throw new Exception(ConnectionError);
            }

            DownloadSubFolder(documentsList, localPath, subFolder, getSubFolders, checkOutFiles);
        }

        /// <summary>
        /// Fetches one folder's listing and downloads every node whose ContentType is 'Document'.
        /// When getSubFolders is set, it then creates a local directory for each 'Folder' node and
        /// recurses with that node's Path as the next folder filter.
        /// </summary>
        private void DownloadSubFolder(string documentsList, string localPath, string subFolder, bool getSubFolders = false, bool checkOutFiles = true)
        {
            if (subFolder == null)
            {
                subFolder = string.Empty;
            }

            // Appends a backslash so names can be concatenated directly: 'C:\out' becomes
            // 'C:\out\'. An empty localPath is left empty, so items land relative to the current
            // directory.
            if (!string.IsNullOrEmpty(localPath) && !localPath.EndsWith("\\") && !localPath.EndsWith("/"))
            {
                localPath += "\\";
            }

            DocumentLibraryNodeCollection results = GetListOfFilesAndFolders(documentsList, subFolder);

            // Files are downloaded before any subfolder is visited. Where re-enumerates results on
            // each pass.
            foreach (DocumentLibraryNode node in results.Where(x => x.ContentType == "Document"))
            {
                string localFilePath = GetLocalItemPath(localPath, node.Name);
                OnActionOccurred(new DocumentActionEventArgs(string.Format("Downloading '{0}' to '{1}'", string.Format("{0}{1}", BaseURL, node.Url), localFilePath)));
                // A failed download throws out of the whole recursion; files already written stay
                // on disk.
                DownloadFile(localFilePath, string.Format("{0}{1}", BaseURL, node.Url), checkOutFiles);
            }

            if (getSubFolders)
            {
                foreach (DocumentLibraryNode node in results.Where(x => x.ContentType == "Folder"))
                {
                    string localFolderPath = GetLocalItemPath(localPath, node.Name);
                    // The returned DirectoryInfo is not used.
                    if (!Directory.Exists(localFolderPath))
                    {
                        var x = Directory.CreateDirectory(localFolderPath);
                    }

                    // The recursion always passes true for getSubFolders, so the whole subtree
                    // below this folder is fetched.
                    DownloadSubFolder(documentsList, string.Format(@"{0}\{1}", localPath, node.Name), node.Path, true, checkOutFiles);
                }
            }
        }

        /// <summary>
        /// Joins localPath and a name that comes from the server, and refuses any result outside
        /// localPath. Both paths go through Path.GetFullPath and are compared case-insensitively,
        /// with a trailing separator on the base. With localPath 'C:\out\', the name '..\x.txt'
        /// resolves to 'C:\x.txt' and throws, while 'a.txt' returns 'C:\out\a.txt'. The appended
        /// separator keeps a sibling such as 'C:\outside' from matching the prefix 'C:\out'.
        /// </summary>
        private static string GetLocalItemPath(string localPath, string name)
        {
            string itemPath = string.Format("{0}{1}", localPath, name);
            // An empty localPath is measured against the current directory.
            string basePath = Path.GetFullPath(string.IsNullOrEmpty(localPath) ? "." : localPath);
            if (!basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) && !basePath.EndsWith(Path.AltDirectorySeparatorChar.ToString()))
            {
                basePath += Path.DirectorySeparatorChar;
            }

            if (!Path.GetFullPath(itemPath).StartsWith(basePath, StringComparison.OrdinalIgnoreCase))
            {
                throw new InvalidOperationException(String.Format("Item '{0}' resolves outside of local folder '{1}'", name, localPath));
            }

            return itemPath;
        }

        /// <summary>
        /// Fetches the item bytes through Copy.GetItem and writes them to localFilePath, replacing
        /// any existing file. When checkoutFile is true, the checkout request is sent before the
        /// null check, so it happens even when no content came back.
        /// </summary>
        public void DownloadFile(string localFilePath, string fileToDownloadUrl, bool checkoutFile = false)
        {
            if (_service == null)
            {
                if (!Connect()) throw new Exception(ConnectionError);
            }

            // The out argument replaces this empty array, and the field information is not used
            // afterwards.
            FieldInformation[] info = new FieldInformation[0];
            byte[] returnValue;
            _service.GetItem(fileToDownloadUrl, out info, out returnValue);

            if (checkoutFile)
            {
                // Passes empty strings for the two remaining CheckOutFile arguments and ignores
                // the return value.
                _document.CheckOutFile(fileToDownloadUrl, "", String.Empty);
            }

            // A null byte array is treated as a missing file, while an empty array is still
            // written as a zero-length file.
            if (returnValue == null) throw new FileNotFoundException(String.Format("File not found: {0}", fileToDownloadUrl));

            File.WriteAllBytes(localFilePath, returnValue);
        }

        /// <summary>
        /// Reads the whole local file into memory and sends it in one CopyIntoItems call to a
        /// single destination URL, then optionally checks it in with MinorCheckin and an empty
        /// comment. It uses _service and _document without calling Connect, so the instance must
        /// already be connected, as UploadDirectory ensures.
        /// </summary>
        public void UploadFile(string localFilePath, string remoteFileUrlAndName, bool checkInFile = true)
        {
            byte[] data = File.ReadAllBytes(localFilePath);
            FieldInformation[] info = new FieldInformation[0];
            CopyResult[] result;
            // The local path is passed as the source URL; the format call yields the same string.
            _service.CopyIntoItems(String.Format(@"{0}", localFilePath), new[] { remoteFileUrlAndName }, info, data, out result);

            // There is one destination, so there is one result and only result[0] is checked. A
            // null result array skips the check.
            if (result != null)
            {
                CopyResult c = result[0];
                if (c.ErrorCode != CopyErrorCode.Success)
                {
                    throw new Exception(string.Format("Error uploading file to SharePoint: '{0}'", c.ErrorMessage));
                }
            }

            if (checkInFile)
            {
                _document.CheckInFile(remoteFileUrlAndName, String.Empty, SharePointConnection.MinorCheckin);
            }
        }

        /// <summary>
        /// Returns the raw Lists.GetList reply for listName, connecting first when either the Lists
        /// or the Sites proxy is missing.
        /// </summary>
        public XmlNode GetList(string listName)
        {
            if (_document == null || _site == null)
            {
                if (!Connect()) throw new Exception(ConnectionError);
            }

            return _document.GetList(listName);
        }

        /// <summary>
        /// Collects the Title of every List element in the list collection, in the order of the
        /// reply.
        /// </summary>
        public List<string> GetLists()
        {
            if (_document == null || _site == null)
            {
                if (!Connect()) throw new Exception(ConnectionError);
            }

            List<string> results = new List<string>();
            XmlNode nodeLists = _document.GetListCollection();
            XmlDocument xDoc = new XmlDocument();
            // Reloading OuterXml into a new XmlDocument provides the name table that the namespace
            // manager needs.
            xDoc.LoadXml(nodeLists.OuterXml);

            XmlNamespaceManager nsManager = new XmlNamespaceManager(xDoc.NameTable);
            // The ns1 prefix maps the SharePoint SOAP namespace so the XPath matches the
            // namespaced List elements; a bare '//List' would find nothing.
            nsManager.AddNamespace("ns1", "http://schemas.microsoft.com/sharepoint/soap/");

            XmlNodeList nodes = xDoc.SelectNodes("//ns1:List", nsManager);

            foreach (XmlNode node in nodes)
            {
                // A List element without a Title attribute throws NullReferenceException here.
                results.Add(node.Attributes["Title"].Value);
            }

            return results;
        }

        /// <summary>
        /// Lists the items of one folder of documentsListName, up to 5000 rows. It calls
        /// GetListItems with an empty view name, a ViewFields element with Properties='True', and
        /// the folder in the query options. A null or empty folderPath adds no Folder element.
        /// </summary>
        public DocumentLibraryNodeCollection GetListOfFilesAndFolders(string documentsListName, string folderPath)
        {
            string xmlString = @"<Contains Scope='RecursiveAll'>    <FieldRef Name='FileLeafRef' /> <Value Type='Text'>{0}</Value></Contains>";
            return GetFilesAndFoldersInListWithFilterFolder(documentsListName, string.Empty, CreateCamlQueryXmlNode(xmlString), CreateViewFieldsXmlNode(), "5000", CreateQueryOptionsXmlNode(false, folderPath), String.Empty);
        }

        /// <summary>
        /// Ie. "<Query><Where><BeginsWith><FieldRef Name='FileLeafRef' /><Value Type='Text'>Test</Value></BeginsWith></Where></Query>"
        /// </summary>
        private XmlElement CreateCamlQueryXmlNode(string querystring)
        {
            // Parses the string and returns its root element; malformed XML makes LoadXml throw
            // XmlException.
            XmlDocument xmlDoc = new System.Xml.XmlDocument();
            xmlDoc.LoadXml(querystring);
            return xmlDoc.DocumentElement;
        }

        private XmlElement CreateViewFieldsXmlNode()
        {
            string fieldsString = "<ViewFields Properties='True' />";
            XmlDocument xmlDoc = new System.Xml.XmlDocument();
            xmlDoc.LoadXml(fieldsString);
            return xmlDoc.DocumentElement;
        }

        /// <summary>
        /// Builds a QueryOptions element by string formatting. For (false, 'Docs/A') it yields
        /// '&lt;QueryOptions&gt;&lt;ViewAttributes
        /// /&gt;&lt;IncludeMandatoryColumns&gt;FALSE&lt;/IncludeMandatoryColumns&gt;&lt;Folder&gt;Docs/A&lt;/Folder&gt;&lt;/QueryOptions&gt;'.
        /// Passing true puts Scope='RecursiveAll' inside ViewAttributes.
        /// </summary>
        private XmlElement CreateQueryOptionsXmlNode(bool viewAttributesScopeRecursiveAll, string folderPath, bool includeMandatoryColumns = false)
        {
            string folderString = string.Empty;
            if (!string.IsNullOrEmpty(folderPath))
            {
                // folderPath is inserted unescaped, so a value containing '&' or '<' makes LoadXml
                // throw.
                folderString = string.Format("<Folder>{0}</Folder>", folderPath);
            }

            string recursiveString = string.Empty;

            if (viewAttributesScopeRecursiveAll)
            {
                recursiveString = @"Scope='RecursiveAll'";
            }

            // bool.ToString gives 'False', and ToUpper turns it into 'FALSE'.
            string xmlString = string.Format(@"<QueryOptions><ViewAttributes {0} /><IncludeMandatoryColumns>{1}</IncludeMandatoryColumns>{2}</QueryOptions>", recursiveString, includeMandatoryColumns.ToString().ToUpper(), folderString);
            XmlDocument xmlDoc = new System.Xml.XmlDocument();
            xmlDoc.LoadXml(xmlString);
            return xmlDoc.DocumentElement;
        }

        /// <summary>
        /// Maps each child element's Name attribute to its DisplayName from the Sites.GetListViews
        /// reply. A repeated Name makes Add throw ArgumentException, and a non-element child fails
        /// the XmlElement cast in the foreach.
        /// </summary>
        public Dictionary<string, string> GetListViews(string list)
        {
            if (_document == null || _site == null)
            {
                if (!Connect()) throw new Exception(ConnectionError);
            }

            Dictionary<string, string> results = new Dictionary<string, string>();

            foreach (XmlElement node in _site.GetListViews(list).ChildNodes)
            {
                results.Add(node.Attributes["Name"].Value, node.Attributes["DisplayName"].Value);
            }

            return results;
        }

        /// <summary>
        /// Returns internal name to display name for the list fields that appear in the given view.
        /// It first gathers the view's FieldRef names, then walks the list's Field definitions and
        /// keeps those whose Name is in that set. The result therefore follows the list's field
        /// order, not the view's. This method does not connect, so the Lists proxy must already
        /// exist.
        /// </summary>
        public Dictionary<string, string> GetListAndViewFields(string listName, string viewName)
        {
            XmlNode results = _document.GetListAndView(listName, viewName);
            XmlNamespaceManager nsManager = new XmlNamespaceManager(results.OwnerDocument.NameTable);
            nsManager.AddNamespace("ns1", "http://schemas.microsoft.com/sharepoint/soap/");

            Dictionary<string, string> columns = new Dictionary<string, string>();
            List<string> viewFieldStrings = new List<string>();

            // The '//' XPath searches the whole reply, so every View/ViewFields in it contributes
            // names.
            XmlNodeList viewFields = results.SelectNodes("//ns1:View/ns1:ViewFields/ns1:FieldRef", nsManager);

            foreach (XmlElement node in viewFields)
            {
                viewFieldStrings.Add(node.Attributes["Name"].Value);
            }

            //column definitions
            XmlNodeList fields = results.SelectNodes("//ns1:List/ns1:Fields/ns1:Field", nsManager);

            foreach (XmlElement node in fields)
            {
                string name = node.Attributes["Name"].Value;
                // List.Contains is a linear scan for each field, and a field name repeated in the
                // list definition makes Add throw.
                if (viewFieldStrings.Contains(name))
                {
                    columns.Add(name, node.Attributes["DisplayName"].Value);
                }
            }

            return columns;
        }

        /// <summary>
        /// Applies the same selection as GetListAndViewFields, but maps each name to the whole
        /// Field element. This keeps Type and MaxLength readable, as
        /// GetSqlDataTypeFromSharePointType needs.
        /// </summary>
        public Dictionary<string, XmlElement> GetListAndViewFieldsInXml(string listName, string viewName)
        {
            XmlNode results = _document.GetListAndView(listName, viewName);
            XmlNamespaceManager nsManager = new XmlNamespaceManager(results.OwnerDocument.NameTable);
            nsManager.AddNamespace("ns1", "http://schemas.microsoft.com/sharepoint/soap/");

            Dictionary<string, XmlElement> columns = new Dictionary<string, XmlElement>();
            List<string> viewFieldStrings = new List<string>();

            XmlNodeList viewFields = results.SelectNodes("//ns1:View/ns1:ViewFields/ns1:FieldRef", nsManager);

            foreach (XmlElement node in viewFields)
            {
                viewFieldStrings.Add(node.Attributes["Name"].Value);
            }

            //column definitions
            XmlNodeList fields = results.SelectNodes("//ns1:List/ns1:Fields/ns1:Field", nsManager);

            foreach (XmlElement node in fields)
            {
                string name = node.Attributes["Name"].Value;
                if (viewFieldStrings.Contains(name))
                {
                    // The stored element still belongs to the reply document, so edits to it
                    // change that document.
                    columns.Add(name, node);
                }
            }

            return columns;
        }

        /// <summary>
        /// Passes the batch straight to Lists.UpdateListItems and returns its reply unchanged;
        /// there is no connect check.
        /// </summary>
        public XmlNode UpdateListItems(string listName, XmlNode updatesXml)
        {
            return _document.UpdateListItems(listName, updatesXml);
        }

        /// <summary>
        /// Applies the same filtering again but returns the Field elements as a list in the list's
        /// field order. No key is used, so duplicate names are kept rather than rejected.
        /// </summary>
        public List<XmlElement> GetListAndViewFieldsElements(string listName, string viewName)
        {
            XmlNode results = _document.GetListAndView(listName, viewName);
            XmlNamespaceManager nsManager = new XmlNamespaceManager(results.OwnerDocument.NameTable);
            nsManager.AddNamespace("ns1", "http://schemas.microsoft.com/sharepoint/soap/");

            List<XmlElement> columns = new List<XmlElement>();
            List<string> viewFieldStrings = new List<string>();

            XmlNodeList viewFields = results.SelectNodes("//ns1:View/ns1:ViewFields/ns1:FieldRef", nsManager);

            foreach (XmlElement node in viewFields)
            {
                viewFieldStrings.Add(node.Attributes["Name"].Value);
            }

            //column definitions
            XmlNodeList fields = results.SelectNodes("//ns1:List/ns1:Fields/ns1:Field", nsManager);

            foreach (XmlElement node in fields)
            {
                string name = node.Attributes["Name"].Value;
                if (viewFieldStrings.Contains(name))
                {
                    columns.Add(node);
                }
            }

            return columns;
        }

        /// <summary>
        /// Runs GetListItems and turns each row element under rs:data into a dictionary of column
        /// name to value. Each dictionary is then turned into a DocumentLibraryNode through
        /// DocumentLibraryData.
        /// </summary>
        private DocumentLibraryNodeCollection GetFilesAndFoldersInListWithFilterFolder(string documentsListName, string folder, XmlNode query, XmlNode viewFields, string rowLimit, XmlNode queryOptions, string webId)
        {
            XmlNode ndResults = _document.GetListItems(documentsListName, folder, query, viewFields, rowLimit, queryOptions, webId);
            List<Dictionary<string, string>> rows = new List<Dictionary<string, string>>();
            DocumentLibraryNodeCollection nodes = new DocumentLibraryNodeCollection();


            XmlNamespaceManager nsManager = new XmlNamespaceManager(ndResults.OwnerDocument.NameTable);
            nsManager.AddNamespace("rs", "urn:schemas-microsoft-com:rowset");

            // A reply without rs:data makes the cast yield null, and the ChildNodes access throws
            // NullReferenceException. Whitespace or text children have null Attributes and are
            // skipped below.
            foreach (XmlNode node in ((XmlElement)ndResults.SelectSingleNode("//rs:data", nsManager)).ChildNodes)
            {
                if (node.Attributes != null)
                {
                    Dictionary<string, string> row = new Dictionary<string, string>();

                    // The attributes are walked from last to first. "ows_" is stripped and
                    // "_x0020_" becomes a space, so "ows_Content_x0020_Type" becomes "Content Type".
                    // Two attributes that reduce to the same name make Add throw.
                    for (int i = node.Attributes.Count - 1; i >= 0; i += -1)
                    {
                        XmlAttribute att = node.Attributes[i];
                        string columnName = att.Name.Replace("ows_", string.Empty).Replace("_x0020_", " ");
                        row.Add(columnName, att.Value);
                    }

                    // Rows lacking these keys get defaults, so every row carries both: an empty
                    // Content Type, and DocIcon '0' from MinorCheckin.
                    if (!row.ContainsKey("Content Type")) row.Add("Content Type", String.Empty);
                    if (!row.ContainsKey("DocIcon")) row.Add("DocIcon", SharePointConnection.MinorCheckin);

                    rows.Add(row);
                }
            }

            // Conversion runs as a second pass after all rows are parsed, so an exception during
            // parsing returns no partial collection.
            foreach (var item in rows)
            {
                DocumentLibraryNode node = DocumentLibraryData.CreateDocumentLibraryNode(item);
                nodes.Add(node);
            }

            return nodes;
        }

        /// <summary>
        /// Fetches list items for a view and strips from each row every attribute whose name,
        /// without the 'ows_' prefix, is missing from viewFields.InnerXml as the exact text
        /// "&lt;FieldRef Name='X' /&gt;". The reply is modified in place and returned whole, so
        /// callers read rs:data themselves.
        /// </summary>
        public XmlNode GetListData(string listName, string viewName, XmlNode query, XmlNode viewFields, string rowLimit, XmlNode queryOptions, string webId)
        {
            // Request the specified view for the specified list:
            XmlNode ndResults = _document.GetListItems(listName, viewName, query, viewFields, rowLimit, queryOptions, webId);

            // Add a namespace for the results:
            XmlNamespaceManager nsManager = new XmlNamespaceManager(ndResults.OwnerDocument.NameTable);
            nsManager.AddNamespace("rs", "urn:schemas-microsoft-com:rowset");

            XmlNode ndListItems = ndResults.SelectSingleNode("//rs:data", nsManager);

            // Remove all the column values the view doesn't contain:
            string viewFieldsString = viewFields.InnerXml;

            foreach (XmlNode node in ndListItems.ChildNodes)
            {
                if (node.Attributes != null)
                {
                    // Walking backwards means removing the current attribute never shifts the
                    // indexes still to be visited.
                    for (int count = node.Attributes.Count - 1; count >= 0; count += -1)
                    {
                        XmlAttribute attribute = node.Attributes[count];
                        // For the attribute 'ows_Title', the search text is "<FieldRef
                        // Name='Title' />"; a FieldRef serialized with other quoting or spacing
                        // does not match.
                        string checkForAttributeString = "<FieldRef Name='" + attribute.Name.Replace("ows_", String.Empty) + "' />";
                        if (!viewFieldsString.Contains(checkForAttributeString))
                        {
                            node.Attributes.Remove(attribute);
                        }
                    }
                }
            }

            return ndResults;
        }

        /// <summary>
        /// Empty until Connect fails; read it after Connect returns false.
        /// </summary>
        public string ConnectionError
        {
            get { return _connectionError; }
        }

        /// <summary>
        /// Does nothing; the proxies stay assigned and the instance can still be used.
        /// </summary>
        public void Close()
        {
        }

        #region Sharepoint On-line Sign-in Routine

        /// <summary>
        /// Returns the first Set-Cookie value starting with Id. It throws when none matches,
        /// and GetValues returns null when the header is absent.
        /// </summary>
        private string MakeRequest(WebHeaderCollection headers, string Id)
        {
            string result = String.Empty;
            const string header = "Set-Cookie";
            string[] values = headers.GetValues(header);
            foreach (string t in values)
            {
                // The prefix test is case-sensitive, and the first matching value wins.
                if (t.StartsWith(Id))
                {
                    result = t;
                    break;
                }
            }

            if (string.IsNullOrEmpty(result))
            {
                throw new Exception(String.Format("Header not found '{0}'", Id));
            }

            return result;
        }

        /// <summary>
        /// Prepares a POST to the '/_forms/default.aspx?wa=wsignin1.0' page on the host of
        /// targetUrl, with the token node's text as the body. Only the scheme and authority of
        /// targetUrl are kept, so a redirect Location keeps its host but loses its path.
        /// </summary>
        private HttpWebRequest CreateRequest(XmlNode pwdNode, string targetUrl)
        {
            Uri uri = new Uri(targetUrl);
            HttpWebRequest req = (HttpWebRequest)WebRequest.Create(String.Format("{0}/_forms/default.aspx?wa=wsignin1.0", uri.GetLeftPart(UriPartial.Authority)));
            req.Method = "POST";
            // Redirects are not followed, so SignIn can read Set-Cookie from the first response
            // and handle a 301 itself.
            req.AllowAutoRedirect = false;
            // Writing to the request stream supplies the body; the request completes when the
            // caller calls GetResponse.
            using (Stream stm = req.GetRequestStream())
            {
                byte[] bodyBytes = Encoding.UTF8.GetBytes(pwdNode.InnerText);
                stm.Write(bodyBytes, 0, bodyBytes.Length);
            }

            return req;
        }

        /// <summary>
        /// Serializes doc indented and without an XML declaration. The sign-in code uses it to put
        /// the full reply into exception messages.
        /// </summary>
        public string AddFormattingToXml(XmlDocument doc)
        {
            using (StringWriter swr = new StringWriter(System.Globalization.CultureInfo.InvariantCulture))
            {
                using (XmlWriter xwr = XmlWriter.Create(swr, GetDefaultXmlSettings()))
                {
                    doc.Save(xwr);
                }
                return swr.ToString();
            }
        }

        /// <summary>
        /// Returns a new settings object on each call, so callers may change it freely.
        /// </summary>
        public XmlWriterSettings GetDefaultXmlSettings()
        {
            return new XmlWriterSettings()
            {
                OmitXmlDeclaration = true,
                Indent = true
            };
        }

        /// <summary>
        /// Sends a GET when soapMessage is empty, and otherwise a POST with a UTF-8 text/xml body,
        /// then parses the whole response into an XmlDocument. Non-success HTTP statuses surface as
        /// a WebException from GetResponse, and a non-XML body makes Load throw.
        /// </summary>
        public XmlDocument GetSoapResponseXml(string url, WebHeaderCollection headers, string soapMessage)
        {
            XmlDocument doc = new XmlDocument();
            // With no resolver set, DTDs and external entities referenced by the reply are not
            // fetched.
            doc.XmlResolver = null;
            WebRequest req = WebRequest.Create(url);

            req.Method = "GET";
            // 180000 ms, independent of ServerTimeout.
            req.Timeout = (1000 * 60 * 3); // three minute timeout

            if (headers != null)
            {
                req.Headers.Add(headers);
            }

            if (!string.IsNullOrEmpty(soapMessage))
            {
                req.Method = "POST";
                req.ContentType = "text/xml; charset=utf-8";

                using (Stream str = req.GetRequestStream())
                {
                    byte[] bodyBytes = System.Text.Encoding.UTF8.GetBytes(soapMessage);
                    str.Write(bodyBytes, 0, bodyBytes.Length);
                }
            }

            using (WebResponse resp = req.GetResponse())
            {
                doc.Load(resp.GetResponseStream());
            }

            return doc;
        }

        /// <summary>
        /// Federated sign-in in three requests. First it GETs the metadata at exchangeConfigUrl and
        /// reads the endpoint from the wsse:Reference text. Next it POSTs the escaped user name and
        /// password, wrapped in the entity and envelope templates, to that endpoint and takes the
        /// RequestSecurityTokenResponse. Last it POSTs that element's OuterXml with ServerURL to
        /// NonFedAuthUrl and returns the reply, in which SignIn looks for the binary token.
        /// </summary>
        private XmlDocument ExchangeAuthroizationToken(string exchangeConfigUrl)
        {
            XmlDocument respDoc = GetSoapResponseXml(exchangeConfigUrl, null, null);

            XmlNamespaceManager nsmgr = new XmlNamespaceManager(respDoc.NameTable);
            // Prefixes and URIs come from Settings, and the XPath below uses the literal prefix
            // 'wsse', so the configured prefix names must match the ones in the expressions.
            nsmgr.AddNamespace(Settings.Default.NsSoapEnv, Settings.Default.NsSoapEnvUri);
            nsmgr.AddNamespace(Settings.Default.NsWsse, Settings.Default.NsWsseUri);

            XmlNode refNode = respDoc.DocumentElement.SelectSingleNode("//wsse:Reference", nsmgr);

            if (refNode == null)
            {
                // The formatted reply is included in the message to show what came back.
                throw new InvalidOperationException("Error parsing reference url for Exchange endpoint." + Environment.NewLine + AddFormattingToXml(respDoc));
            }

            string url = refNode.InnerText;

            // SecurityElement.Escape turns characters such as '<' and '&' in the credentials into
            // entities, so they cannot break the XML envelope.
            string soapMsg = String.Format(Settings.Default.EntityTemplate, url,
                string.Format(Settings.Default.EnvelopeTemplate, 
                System.Security.SecurityElement.Escape(ServerUserName),
                System.Security.SecurityElement.Escape(ServerPassword)),
                Settings.Default.DefaultPolicy);

            respDoc = GetSoapResponseXml(url, null, soapMsg);

            // A new manager is needed because the second reply is a different document with its
            // own name table.
            nsmgr = new XmlNamespaceManager(respDoc.NameTable);
            nsmgr.AddNamespace(Settings.Default.NsSoapEnv, Settings.Default.NsSoapEnvUri);
            nsmgr.AddNamespace(Settings.Default.NsWst, Settings.Default.NsWstUri);
            nsmgr.AddNamespace(Settings.Default.NsWsp, Settings.Default.NsWspUri);

            XmlNode reqSecNode = respDoc.DocumentElement.SelectSingleNode("//wst:RequestSecurityTokenResponse", nsmgr);

            if (reqSecNode == null) throw new Exception("Error parsing RequestSecurityTokenResponse node." + Environment.NewLine + AddFormattingToXml(respDoc));

            soapMsg = String.Format(Settings.Default.EntityTemplate, Settings.Default.NonFedAuthUrl, reqSecNode.OuterXml, ServerURL);
            return GetSoapResponseXml(Settings.Default.NonFedAuthUrl, null, soapMsg);
        }

        /// <summary>
        /// Returns a cookie string for the Online branch of Connect. It looks up the user's realm,
        /// then either takes the federated path through ExchangeAuthroizationToken or posts the
        /// credentials directly. It extracts wsse:BinarySecurityToken, posts it to the site's
        /// sign-in page, and joins the two Set-Cookie values found by the RtFaHeader and
        /// FedAuthHeader prefixes as 'first; second;'.
        /// </summary>
        private string SignIn()
        {
            // SecurityElement.Escape is applied to the user name before it is formatted into the
            // domain URL template.
            XmlDocument soapResponseDoc = GetSoapResponseXml(string.Format(Settings.Default.DefaultDomainTemplate, System.Security.SecurityElement.Escape(ServerUserName)), null, null);

            // A reply without UserRealm makes SelectSingleNode return null, and .InnerText then
            // throws. The comparison is ordinal and case-sensitive.
            if (soapResponseDoc.DocumentElement.SelectSingleNode("//UserRealm").InnerText == Settings.Default.FedName)
            {
                //MSO Login
                string mexEndPointUrl = soapResponseDoc.DocumentElement.SelectSingleNode("//MEXURL").InnerText;
                soapResponseDoc = ExchangeAuthroizationToken(mexEndPointUrl);
            }
            else
            {
                //this is a non federated user. use the MSO site to get the streams
                string soapMsg = String.Format(Settings.Default.RequestXmlTemplate, ServerUserName, System.Security.SecurityElement.Escape(ServerPassword), ServerURL);
                // The reply of this single POST takes the place of the federated result, so both
                // branches reach the same token search.
                soapResponseDoc = GetSoapResponseXml(Settings.Default.NonFedAuthUrl, null, soapMsg);
            }

            XmlNamespaceManager nsmgr = new XmlNamespaceManager(soapResponseDoc.NameTable);
            nsmgr.AddNamespace(Settings.Default.NsSoapEnv, Settings.Default.NsSoapEnvUri);
            nsmgr.AddNamespace(Settings.Default.NsWsse, Settings.Default.NsWsseUri);
            nsmgr.AddNamespace(Settings.Default.NsWsu, Settings.Default.NsWsuUri);

            // The token is searched for across the whole document; if it is missing, the method
            // throws with the formatted reply appended.
            XmlNode pwdNode = soapResponseDoc.SelectSingleNode("//wsse:BinarySecurityToken", nsmgr);

            if (pwdNode == null)
            {
                throw new InvalidOperationException(Settings.Default.HttpRequestError + Environment.NewLine + AddFormattingToXml(soapResponseDoc));
            }

            // The first POST targets the ServerURL host, and using blocks dispose both responses.
            using (HttpWebResponse spoAuthResp = (HttpWebResponse)CreateRequest(pwdNode, ServerURL).GetResponse())
            {
                // Only a 301 is followed, and only once, to the host in its Location header. Any
                // other status falls through to reading cookies from this response, and
                // MakeRequest throws if they are absent.
                if (spoAuthResp.StatusCode == HttpStatusCode.MovedPermanently)
                {
                    using (HttpWebResponse redirectResp = (HttpWebResponse)CreateRequest(pwdNode, spoAuthResp.Headers["Location"]).GetResponse())
                    {
                        // MakeRequest runs once per cookie, each time returning the first
                        // Set-Cookie value that starts with the configured prefix.
                        return string.Format("{0}; {1};", MakeRequest(redirectResp.Headers, Settings.Default.RtFaHeader), MakeRequest(redirectResp.Headers, Settings.Default.FedAuthHeader));
                    }
                }

                return string.Format("{0}; {1};", MakeRequest(spoAuthResp.Headers, Settings.Default.RtFaHeader), MakeRequest(spoAuthResp.Headers, Settings.Default.FedAuthHeader));
            }
        }

        #endregion Sharepoint On-line Sign-in Routine
    }
}
