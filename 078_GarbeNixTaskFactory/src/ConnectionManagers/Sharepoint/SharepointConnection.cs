/*
 * Wraps SharePoint's SOAP Lists, Views and Copy web services behind one connection object. Connect
 * creates the three service wrappers, points them at the server URL's _vti_bin endpoints, applies
 * timeout, proxy and one of four credential schemes, then makes one probe call. Most public
 * operations call Connect on demand when a wrapper field is still null, and turn a failed connect
 * into an exception carrying ConnectionError. File transfers go one file at a time through the
 * Copy service, with optional check-in or check-out through the Lists service, and each file is
 * announced through ActionOccurred. For online deployments, GetTokenCookie runs a WS-Trust token
 * exchange and posts the token to the site's sign-in form to collect the FedAuth and rtFa cookies.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System.Xml;

using GarbeNix.TaskFactory.ConnectionManagers.Sharepoint;

using GarbeNix.TaskFactory.ConnectionManagers.ListsService;
using GarbeNix.TaskFactory.ConnectionManagers.ViewsService;
using GarbeNix.TaskFactory.ConnectionManagers.CopyService;
using GarbeNix.TaskFactory.ConnectionManagers.AuthenticationService;
using System.Linq;
using System.Security;
using System.ComponentModel;

namespace GarbeNix.TaskFactory.ConnectionManagers.Sharepoint
{
    public class SharePointConnection
    {
        private string _serverUrl=string.Empty;
        private string _serverUserName=string.Empty;
        private string _serverPassword=string.Empty;
        /// <summary>
        /// Seconds, not milliseconds: Connect multiplies by 1000, so the default 60 gives each
        /// wrapper a 60,000 ms timeout.
        /// </summary>
        private int _serverTimeout=60;
        private bool _useProxy;
        private string _proxyServer=string.Empty;
        private int _proxyPort;
        private string _proxyUserName=string.Empty;
        private string _proxyPassword=string.Empty;
        /// <summary>
        /// Set by Connect to only the scheme, host and port of the server URL, with any site path
        /// and trailing slash dropped. Downloads prepend it to each document's Url.
        /// </summary>
        private string _baseUrl=string.Empty;
        /// <summary>
        /// Holds the message of the last exception caught by Connect and stays empty until a
        /// connect fails. Callers that connect on demand rethrow it as a plain Exception.
        /// </summary>
        private string _connectionError = string.Empty;

        /// <summary>
        /// Chooses the credential branch in Connect. An empty ServerUserName overrides every choice
        /// with default credentials.
        /// </summary>
        public enum SharepointDeploymentType
        {
            Premise,
            Online,
            [Description("Claims Based Authentication")]
            ClaimsBasedAuthentication
        }

        /// <summary>
        /// Check-in type codes are kept as strings because CheckInFile takes the type as a string.
        /// UploadFile passes MinorCheckin.
        /// </summary>
        public const string OverwriteFileCheckIn = "2";
        public const string MinorCheckin = "0";

        /// <summary>
        /// Created once by Connect and reused on later calls. A null value means Connect has not
        /// run yet, and the public methods test for that to trigger a connect.
        /// </summary>
        private ListsWrapper _lists;
        private ViewsWrapper _views;
        private CopyWrapper _copy;

        /// <summary>
        /// Raised once per file before it is uploaded or downloaded, with a message naming source
        /// and destination.
        /// </summary>
        public delegate void ActionOccurredEventHandler(object sender, DocumentActionEventArgs e);
        public event ActionOccurredEventHandler ActionOccurred;

        /// <summary>
        /// Fires only when a handler is attached. The null check avoids a NullReferenceException
        /// when there are no subscribers.
        /// </summary>
        protected virtual void OnActionOccurred(DocumentActionEventArgs args)
        {
            if (ActionOccurred != null)
            {
                ActionOccurred(this, args);
            }
        }

        public SharepointDeploymentType DeploymentType { get ;set;}

        /// <summary>
        /// Maps a SharePoint field element's Type attribute to an SSIS column type and size. Every
        /// output is reset first, so a caller gets DT_WSTR with all sizes zero unless a case
        /// changes them. Only the string default sets Length; the numeric, date, boolean and GUID
        /// cases leave it at 0. A field without a Type attribute makes the indexer return null and
        /// throws NullReferenceException.
        /// </summary>
        internal static void GetDtsTypeFromField(XmlElement field, ref DataType DtsType, ref int Length, ref int Precision, ref int Scale, ref int CodePage)
		{
				DtsType = DataType.DT_WSTR;
				Length = 0;
				Precision = 0;
				Scale = 0;
				CodePage = 0;
            // Several list-specific types such as AllDayEvent and Attachments are treated as flags
            // and become DT_BOOL. Number and Currency both become 8-byte floats.
            switch(field.Attributes["Type"].Value)
			{
				case "Boolean":
                case "AllDayEvent":
                case "Attachments":
                case "CrossProjectLink":
                case "Recurrence":
					DtsType = DataType.DT_BOOL;
					break;

				case "DateTime":
					DtsType = DataType.DT_DBTIMESTAMP;
					break;

				case "Number":
				case "Currency":
					DtsType = DataType.DT_R8;
					break;

				case "Counter":
				case "Integer":
					DtsType = DataType.DT_I4;
					break;

                case "Guid":
                    DtsType = DataType.DT_GUID;
                    break;

				// Every other type, including Text, Note, Choice and Lookup, becomes a Unicode
				// string. For example, MaxLength="255" gives length 255, and a field without
				// MaxLength gives 4000.
				default:
                    if (field.HasAttribute("MaxLength"))
                    {
                        // Convert.ToInt32 throws FormatException if MaxLength is not a whole
                        // number.
                        Length = Convert.ToInt32(field.Attributes["MaxLength"].Value);
                    }
					else
						Length = 4000;
					break;
			}
		}

        /// <summary>
        /// A value set here lasts only until the next Connect, which recomputes it from ServerURL.
        /// </summary>
        public string BaseURL { get { return this._baseUrl; } set { this._baseUrl = value; } }

        public string ServerURL { get { return this._serverUrl; } set { this._serverUrl = value; } }
        public string ServerUserName { get { return this._serverUserName; } set { this._serverUserName = value; } }
        public string ServerPassword { get { return this._serverPassword; } set { this._serverPassword = value; } }
        public int ServerTimeout { get { return this._serverTimeout; } set { this._serverTimeout = value; } }
        public bool UseProxy { get { return this._useProxy; } set { this._useProxy = value; } }
        public string ProxyServer { get { return this._proxyServer; } set { this._proxyServer = value; } }
        public string ProxyUserName { get { return this._proxyUserName; } set { this._proxyUserName = value; } }
        public string ProxyPassword { get { return this._proxyPassword; } set { this._proxyPassword = value; } }
        public int ProxyPort { get { return this._proxyPort; } set { this._proxyPort = value; } }

        /// <summary>
        /// Returns true when setup and the probe call succeed. Otherwise it returns false and
        /// leaves the exception message in ConnectionError. Wrappers are created only when null, so
        /// calling again reconfigures the same instances with the current settings. All work after
        /// wrapper creation sits inside the try block, so configuration, token and login failures
        /// return false and never throw.
        /// </summary>
        public bool Connect()
        {
            if (_lists == null)
            {
                //Create a Lists Web Service
                _lists = new ListsWrapper();
            }

            if (_views == null)
            {
                //Create a Views Web Service
                _views = new ViewsWrapper();
            }

            if (_copy == null)
            {
                //Create a copy web service
                _copy = new CopyWrapper();
            }



            try
            {
                // new Uri throws UriFormatException for an empty or relative ServerURL. The catch
                // below turns that into a false result.
                _baseUrl = new Uri(_serverUrl).GetLeftPart(UriPartial.Authority);
                //Modify the URL of the Web Service to point to the desired web
                _lists.Url = string.Format("{0}/_vti_bin/Lists.asmx", _serverUrl);
                _views.Url = string.Format("{0}/_vti_bin/Views.asmx", _serverUrl);
                _copy.Url = string.Format("{0}/_vti_bin/Copy.asmx", _serverUrl);
                // For example, ServerTimeout 30 gives 30,000 ms on each of the three wrappers.
                _lists.Timeout = Convert.ToInt32(this._serverTimeout) * 1000;
                _views.Timeout = Convert.ToInt32(this._serverTimeout) * 1000;
                _copy.Timeout = Convert.ToInt32(this._serverTimeout) * 1000;
                // Asks the HTTP stack to send credentials with later requests without first
                // waiting for a 401 challenge.
                _lists.PreAuthenticate = true;
                _views.PreAuthenticate = true;
                _copy.PreAuthenticate = true;

                // Stays null unless UseProxy is set. It is applied to the claims login service
                // inside the branch below and to the three wrappers after the credential branches.
                WebProxy proxy=null;
                if (this._useProxy)
                {
                    proxy = new WebProxy(this._proxyServer,this._proxyPort);
                    // Proxy credentials are attached only when a proxy user name is given, so the
                    // proxy is otherwise reached without credentials.
                    if (!String.IsNullOrEmpty(this._proxyUserName))
                    {
                        proxy.Credentials = new NetworkCredential(this._proxyUserName, this._proxyPassword);
                    }

                    if (this.DeploymentType==SharepointDeploymentType.ClaimsBasedAuthentication)
                    {
                        this._lists.UseClaimsHeader = true;
                        this._views.UseClaimsHeader = true;
                        this._copy.UseClaimsHeader = true;
                    }
                }

                // With no user name, the process's own Windows credentials are used whatever
                // DeploymentType says. The Online and claims branches run only when a user name is
                // present.
                if (String.IsNullOrEmpty(this._serverUserName))
                {
                    this._lists.UseDefaultCredentials = true;
                    this._views.UseDefaultCredentials = true;
                    this._copy.UseDefaultCredentials = true;
                }
                else if (this.DeploymentType == SharepointDeploymentType.Premise)
                {
                    if (this._serverUserName.Contains("\\"))
                    {
                        var login = this._serverUserName.Split(new string[] { "\\" }, StringSplitOptions.None);
                        this._lists.Credentials = new NetworkCredential(login[1], this._serverPassword, login[0]);
                        this._views.Credentials = new NetworkCredential(login[1], this._serverPassword, login[0]);
                        this._copy.Credentials = new NetworkCredential(login[1], this._serverPassword, login[0]);
                    }
                    else
                    {
                        this._lists.Credentials = new NetworkCredential(this._serverUserName, this._serverPassword);
                        this._views.Credentials = new NetworkCredential(this._serverUserName, this._serverPassword);
                        this._copy.Credentials = new NetworkCredential(this._serverUserName, this._serverPassword);
                    }
                }
                else if (this.DeploymentType == SharepointDeploymentType.Online)
                {
                    // GetTokenCookie returns one header-style string holding the FedAuth and rtFa
                    // cookies, and the same string goes to all three wrappers. Any failure in the
                    // token exchange lands in the catch block.
                    var token = GetTokenCookie();
                    this._lists.Cookie = token;
                    this._views.Cookie = token;
                    this._copy.Cookie = token;
                }
                else if (this.DeploymentType == SharepointDeploymentType.ClaimsBasedAuthentication)
                {
                    // Forms login through the site's authentication service. The cookie it
                    // receives lands in the new CookieContainer, and on success that same
                    // container instance is shared by all three wrappers.
                    var authentication = new GarbeNix.TaskFactory.ConnectionManagers.AuthenticationService.Authentication();
                    authentication.Url = String.Format("{0}/_vti_bin/authentication.asmx", this._serverUrl);
                    authentication.CookieContainer = new CookieContainer();
                    // Lets the login call follow server redirects without extra handling here.
                    authentication.AllowAutoRedirect = true;
                    if (proxy!=null)
	                {
		                authentication.Proxy=proxy; 
	                }
                    var loginResult = authentication.Login(this._serverUserName, this._serverPassword);
                    if (loginResult.ErrorCode==LoginErrorCode.NoError)
                    {
                        this._lists.CookieContainer = authentication.CookieContainer;
                        this._views.CookieContainer = authentication.CookieContainer;
                        this._copy.CookieContainer = authentication.CookieContainer;
                    }
                    else if(loginResult.ErrorCode==AuthenticationService.LoginErrorCode.PasswordNotMatch)
                    {
                        // Thrown exceptions are caught by this method's own catch, so the caller
                        // only sees the message through ConnectionError.
                        throw(new Exception("Password is invalid"));
                    }
                    else if(loginResult.ErrorCode==AuthenticationService.LoginErrorCode.NotInFormsAuthenticationMode)
                    {
                        throw(new Exception("Server is not in forms authentication mode."));
                    }
                }

                // Assigned after the credential branches. The online token exchange above uses its
                // own web requests, which do not receive this proxy.
                if (proxy!=null)
                {
                    this._lists.Proxy = proxy;
                    this._views.Proxy = proxy;
                    this._copy.Proxy = proxy;
                }
                     
                // The result is discarded. The call only proves that URL, credentials and network
                // work, because any failure raises an exception and Connect returns false.
                this._lists.GetListCollection();

                return true;
            }
            catch(Exception e)
            {
                // Only the message is kept. The exception type and any inner exception are not
                // stored.
                this._connectionError = e.Message;
                return false;
            }               
        }

        /// <summary>
        /// Uploads the files directly inside localDirectory that match filter into remotePath,
        /// checking each in by default. It connects on demand and throws if that fails. The first
        /// failing upload throws and stops the loop, and files already uploaded stay on the server.
        /// </summary>
        public void UploadDirectory(string localDirectory, string remotePath, string filter, bool checkInFiles=true)
        {
            if (this._copy == null)
            {
                if (!this.Connect()) 
                {
                    throw new Exception(this._connectionError);
                }
            }

            if (!Directory.Exists(localDirectory))
            {
                throw new DirectoryNotFoundException(localDirectory);
                
            }
            // A null or empty filter means every file.
            if (String.IsNullOrEmpty(filter))
            {
                filter = "*.*";
            }

            // A trailing slash is added so file names can be appended directly. For example,
            // "Lib/Docs" becomes "Lib/Docs/", and "a.txt" then goes to "Lib/Docs/a.txt".
            if (!remotePath.EndsWith("/"))
            {
                remotePath = remotePath + "/";
            }

            // Searches the top directory only and returns full local paths. Subfolders are not
            // uploaded.
            string[] files = Directory.GetFiles(localDirectory, filter);

            foreach (var localFilePath in files)
            {
                this.OnActionOccurred(new DocumentActionEventArgs(String.Format("Uploading '{0}' to '{1}'", localFilePath, remotePath)));
                this.UploadFile(localFilePath, (String.Format("{0}{1}", remotePath, Path.GetFileName(localFilePath))),checkInFiles);
            }
        }

        /// <summary>
        /// Downloads the documents in one folder of a document library into localPath, optionally
        /// recursing into subfolders and checking out each file. It connects on demand and rethrows
        /// a connect failure.
        /// </summary>
        public void DownloadDirectory(string documentsList, string localPath, string subFolder, bool getSubFolders=false, bool checkOutFiles=true)
        {
            if (this._copy == null)
            {
                if (!this.Connect()) 
                {
                    throw new Exception(this._connectionError);
                }
            }
            

            this.DownloadFilesFromDirectory(documentsList,localPath, subFolder,getSubFolders,checkOutFiles);
        }

        /// <summary>
        /// One recursion level: one listing call for the folder, then one download per document. If
        /// getSubFolders is set, it creates a matching local folder for each subfolder and recurses
        /// into it. localPath is joined by plain concatenation, so it must end in a path separator.
        /// For example, "C:\out\" with document "a.docx" writes "C:\out\a.docx", and folder "Sub"
        /// recurses with "C:\out\Sub\".
        /// </summary>
        private void DownloadFilesFromDirectory(string documentsList, string localPath, string subFolder, bool getSubFolders=false, bool checkOutFiles=true)
        {
            // A null subFolder is treated as empty, so GetQueryOptions leaves out the Folder
            // element and the library root is listed.
            if (subFolder == null)
            {
                subFolder = String.Empty;
            }
           
            var files = this.GetListOfFilesAndFolders(documentsList, subFolder);

            // Items whose ContentType is neither exactly "Document" nor "Folder" are skipped.
            // Where is lazy, so this and the folder filter below each walk the same collection.
            var listFiles = files.Where(a => a.ContentType == "Document");
            foreach (var file in listFiles)
            {
                this.OnActionOccurred(new DocumentActionEventArgs(
                    String.Format("Downloading '{0}' to '{1}'",
                    String.Format("{0}{1}", this.BaseURL, file.Url), String.Format("{0}{1}", localPath, file.Name))));

                // BaseURL has no trailing slash, so the joined remote URL is correct only when
                // file.Url begins with one.
                this.DownloadFile(String.Format("{0}{1}", localPath, file.Name), String.Format("{0}{1}", this.BaseURL, file.Url), checkOutFiles);


            }

            if (getSubFolders)
            {
                var listsubFolders = files.Where(a => a.ContentType == "Folder");
                foreach (var folderToZip in listsubFolders)
                {
                    if (!Directory.Exists(String.Format("{0}{1}", localPath, folderToZip.Name)))
                    {
                        Directory.CreateDirectory(String.Format("{0}{1}", localPath, folderToZip.Name));
                    }
                    // Passes the folder's library Path as the next subFolder and forces
                    // getSubFolders to true, so recursion continues to any depth.
                    DownloadFilesFromDirectory(documentsList, String.Format("{0}{1}\\", localPath, folderToZip.Name), folderToZip.Path, true, checkOutFiles);

                }
            }
        }

       

        /// <summary>
        /// Fetches one document through the Copy service's GetItem, optionally checks it out
        /// through the Lists service, and writes the bytes to localFilePath. It connects on demand.
        /// A null byte array is reported as FileNotFoundException, and no local file is written in
        /// that case.
        /// </summary>
        public void DownloadFile(string localFilePath, string fileToDownloadUrl, bool checkoutFile=false)
        {
            if (this._copy == null)
            {
                if (!this.Connect()) 
                {
                    throw new Exception(this._connectionError);
                }
            }

            FieldInformation[] fieldInfo = new FieldInformation[0];
            byte[] fileBytes;
             this._copy.GetItem(fileToDownloadUrl, out fieldInfo, out fileBytes);

             if (checkoutFile) this._lists.CheckOutFile(fileToDownloadUrl, "true", String.Empty);
            
            if (fileBytes == null)
            {
                throw new FileNotFoundException(String.Format("Could not download file '{0}'. Verify the document exists.", fileToDownloadUrl));
            }

            // Creates the file or replaces an existing one. The target directory must already
            // exist.
            File.WriteAllBytes(localFilePath, fileBytes);
        }

        /// <summary>
        /// Reads the whole local file into memory and sends it in a single CopyIntoItems call with
        /// one destination URL. It then checks the file in with an empty comment unless checkInFile
        /// is false. It uses the wrappers directly, so Connect must have succeeded before a direct
        /// call.
        /// </summary>
        public void UploadFile(string localFilePath, string remoteFileUrlAndName, bool checkInFile=true)
        {
            
            byte[] fileContents = System.IO.File.ReadAllBytes(localFilePath);
            FieldInformation[] fieldInfo = new FieldInformation[0];
            CopyResult[] result;

            this._copy.CopyIntoItems(String.Format("file://{0}", localFilePath), new String[] { remoteFileUrlAndName }, fieldInfo, fileContents, out result);

            // Only one destination was given, so only the first result is checked. A null result
            // array skips the check.
            if (result != null)
            {
                var cr = result[0];
                if (cr.ErrorCode != CopyErrorCode.Success)
                {
                    throw new Exception(String.Format("Could not upload file. Error returned from the server was '{0}'. Verify the URL for the remote file is valid.",cr.ErrorMessage));
                }
            }


            if (checkInFile)
            {
                this._lists.CheckInFile(remoteFileUrlAndName, "", MinorCheckin);
            }
            
        }



        /// <summary>
        /// Returns the list's raw schema node from the Lists service, connecting first if either
        /// wrapper is missing.
        /// </summary>
        public XmlNode GetList(string listName)
        {
            if (this._lists== null || this._views == null)
            {
                if (!this.Connect())
                {
                    throw new Exception(this._connectionError);
                }
            }

            return this._lists.GetList(listName);
        }

        /// <summary>
        /// Returns the Title of every list on the site, in the order the service returns them.
        /// </summary>
        public List<string> GetLists()
        {
            if (this._lists == null || this._views == null)
            {
                if (!this.Connect())
                {
                    throw new Exception(this._connectionError);
                }
            }

            List<string> lists = new List<string>();

            var listCollection = this._lists.GetListCollection();

           // The collection is reparsed into its own XmlDocument so a namespace manager built on
           // its name table can resolve the ls prefix in XPath.
           XmlDocument doc = new XmlDocument();
            doc.LoadXml(listCollection.OuterXml);

            XmlNamespaceManager nsmgr = new XmlNamespaceManager(doc.NameTable);

            nsmgr.AddNamespace("ls","http://schemas.microsoft.com/sharepoint/soap/");
            // The // axis finds List elements at any depth under the document.
            var nodes = doc.SelectNodes("//ls:List",nsmgr);

            foreach (XmlNode node in nodes)
            {
                // A List element without a Title attribute throws NullReferenceException.
                lists.Add(node.Attributes["Title"].Value);
            }
            
            return lists;
        }

        /// <summary>
        /// Lists the documents and folders directly inside folderPath, with an empty path meaning
        /// the library root. The CAML filter keeps only items whose ContentType is Document or
        /// Folder, and the call returns at most 10,000 rows. No further pages are requested.
        /// </summary>
        public DocumentLibraryNodeCollection GetListOfFilesAndFolders(string documentsListName, string folderPath)
        {
            string filter = "<Query><Where><Or><Eq><FieldRef Name='ContentType' /><Value Type='Text'>Document</Value></Eq><Eq><FieldRef Name='ContentType' /><Value Type='Text'>Folder</Value></Eq></Or></Where></Query>";

            var results = this.GetListDataDocumentLibrary(documentsListName, String.Empty, this.GetQuery(filter), this.GetViewFieldsXml(), "10000", this.GetQueryOptions(false, folderPath, false), String.Empty);

            return results; 
        }

        /// <summary>
        /// Parses a CAML fragment into a detached element. Malformed text throws XmlException.
        /// </summary>
        private XmlElement GetQuery(string filterCriteria)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(filterCriteria);
            XmlElement query = doc.DocumentElement;

            return query;
        }

        /// <summary>
        /// An empty ViewFields element is sent; no fields are named in it.
        /// </summary>
        private XmlElement GetViewFieldsXml()
        {
            string viewFields = "<ViewFields></ViewFields>";

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(viewFields);
            return doc.DocumentElement;
        }

        /// <summary>
        /// Builds the QueryOptions element for GetListItems. folderName is inserted as raw text, so
        /// it must not contain XML markup characters or LoadXml throws.
        /// </summary>
        private XmlElement GetQueryOptions(bool isRecursive, string folderName, bool includeHidden=false)
        {
            string folderCriteria = string.Empty;

            if (!String.IsNullOrEmpty(folderName))
            {
                folderCriteria = String.Format("<Folder>{0}</Folder>", folderName);
            }

            // The format slots are the Scope attribute, the upper-cased includeHidden flag ("TRUE"
            // or "FALSE") for IncludeMandatoryColumns, and the optional Folder element. For
            // example, isRecursive false and includeHidden false give Scope="" and FALSE, and an
            // empty ListItemCollectionPositionNext asks for the first page.
            string queryOptions = String.Format("<QueryOptions><IncludeMandatoryColumns>{1}</IncludeMandatoryColumns><IncludeAttachmentUrls>FALSE</IncludeAttachmentUrls><Paging ListItemCollectionPositionNext=\"\"/><ViewAttributes Scope=\"{0}\"></ViewAttributes>{2}</QueryOptions>", isRecursive ? "Recursive" : string.Empty, includeHidden.ToString().ToUpper(), folderCriteria);

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(queryOptions);
            XmlElement queryOptionsXml = doc.DocumentElement;

            return queryOptionsXml;
        }

        /// <summary>
        /// Maps each view's Name attribute to its DisplayName for the given list, connecting on
        /// demand. Dictionary.Add throws ArgumentException if two views share a Name.
        /// </summary>
        public Dictionary<string, string> GetListViews(string list)
        {
            if (this._lists== null || this._views == null)
            {
                if (!this.Connect())
                {
                    throw new Exception(this._connectionError);
                }
            }

            Dictionary<string, string> views = new Dictionary<string, string>();
            var viewCollection = this._views.GetViewCollection(list);
            foreach (XmlElement view in viewCollection.ChildNodes)
            {
                views.Add(view.Attributes["Name"].Value,view.Attributes["DisplayName"].Value);
            }
            return views;
        }

        /// <summary>
        /// Returns internal-name to display-name pairs for the list fields that the named view
        /// shows. Results follow the list's field order, not the view's. It does not connect on
        /// demand, so Connect must have succeeded first. Duplicate field names throw
        /// ArgumentException.
        /// </summary>
        public Dictionary<string, string> GetListAndViewFields(string listName, string viewName)
        {
            var listAndView = this._lists.GetListAndView(listName, viewName);
            // The fn prefix is resolved against the returned node's own name table, and both XPath
            // queries are evaluated relative to that node.
            XmlNamespaceManager nsmgr = new XmlNamespaceManager(listAndView.OwnerDocument.NameTable);
            nsmgr.AddNamespace("fn", "http://schemas.microsoft.com/sharepoint/soap/");
            Dictionary<string, string> returnValue = new Dictionary<string, string>();
            var selectFields = new List<string>();

            XmlNodeList viewFieldRefs = listAndView.SelectNodes("fn:View/fn:ViewFields/fn:FieldRef", nsmgr);

            foreach (XmlElement item in viewFieldRefs)
            {
                selectFields.Add(item.Attributes["Name"].Value);
            }

            XmlNodeList listFields = listAndView.SelectNodes("fn:List/fn:Fields/fn:Field", nsmgr);

            foreach (XmlElement item in listFields)
            {
                var fieldName = item.Attributes["Name"].Value;
                // List.Contains is a linear scan, so matching costs the number of view fields
                // times the number of list fields.
                if (selectFields.Contains(fieldName))
                {
                    returnValue.Add(fieldName, item.Attributes["DisplayName"].Value);
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Same selection as GetListAndViewFields, but keeps each whole Field element keyed by
        /// internal name. Those elements carry the Type and MaxLength attributes that
        /// GetDtsTypeFromField reads.
        /// </summary>
        public Dictionary<string, XmlElement> GetListAndViewFieldsInXml(string listName, string viewName)
        {
            var listAndView = this._lists.GetListAndView(listName, viewName);
            XmlNamespaceManager nsmgr = new XmlNamespaceManager(listAndView.OwnerDocument.NameTable);
            nsmgr.AddNamespace("fn", "http://schemas.microsoft.com/sharepoint/soap/");
            Dictionary<string, XmlElement> returnValue = new Dictionary<string, XmlElement>();
            var selectFields = new List<string>();

            XmlNodeList viewFieldRefs = listAndView.SelectNodes("fn:View/fn:ViewFields/fn:FieldRef", nsmgr);

            foreach (XmlElement item in viewFieldRefs)
            {
                selectFields.Add(item.Attributes["Name"].Value);
            }

            XmlNodeList listFields = listAndView.SelectNodes("fn:List/fn:Fields/fn:Field", nsmgr);

            foreach (XmlElement item in listFields)
            {
                var fieldName = item.Attributes["Name"].Value;
                if (selectFields.Contains(fieldName))
                {
                    returnValue.Add(fieldName, item);
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Passes the batch straight to the Lists service and returns its result node unchanged.
        /// </summary>
        public XmlNode UpdateListItems(string listName, XmlNode updatesXml)
        {
            return this._lists.UpdateListItems(listName, updatesXml);
            
        }

        /// <summary>
        /// Same selection again, returned as an ordered list of Field elements in the list's field
        /// order.
        /// </summary>
        public List<XmlElement> GetListAndViewFieldsElements(string listName, string viewName)
        {
            var listAndView = this._lists.GetListAndView(listName, viewName);
            XmlNamespaceManager nsmgr = new XmlNamespaceManager(listAndView.OwnerDocument.NameTable);
            nsmgr.AddNamespace("fn", "http://schemas.microsoft.com/sharepoint/soap/");
           
            var returnValue = new List<XmlElement>();
            var selectFields = new List<string>();

            XmlNodeList viewFieldRefs = listAndView.SelectNodes("fn:View/fn:ViewFields/fn:FieldRef", nsmgr);

            foreach (XmlElement item in viewFieldRefs)
            {
                selectFields.Add(item.Attributes["Name"].Value);
            }

            XmlNodeList listFields = listAndView.SelectNodes("fn:List/fn:Fields/fn:Field", nsmgr);

            foreach (XmlElement item in listFields)
            {
                var fieldName = item.Attributes["Name"].Value;
                if (selectFields.Contains(fieldName))
                {
                    returnValue.Add(item);
                }
            }

            return returnValue;

        }

        /// <summary>
        /// Runs GetListItems and turns each row of the rs:data rowset into a name-to-value
        /// dictionary, then converts each dictionary to a node. If the response has no rs:data
        /// element, the cast result is null and the loop throws NullReferenceException.
        /// </summary>
        private DocumentLibraryNodeCollection GetListDataDocumentLibrary(string listName, string viewName, XmlNode query, XmlNode viewFields, string rowLimit, XmlNode queryOptions, string webId)
        {
            var listItemsElement = this._lists.GetListItems(listName, viewName,query,viewFields,rowLimit,queryOptions,webId);

            var docLibraryData = new List<Dictionary<string, string>>();

            DocumentLibraryNodeCollection docLibraryNodes = new DocumentLibraryNodeCollection();

            XmlNamespaceManager nsmgr = new XmlNamespaceManager(listItemsElement.OwnerDocument.NameTable);
            nsmgr.AddNamespace("rs", "urn:schemas-microsoft-com:rowset");
            foreach (XmlNode childNode in ((XmlElement)listItemsElement.SelectSingleNode("rs:data", nsmgr)).ChildNodes)
            {
                // Whitespace and text nodes between rows have null Attributes and are skipped.
                if (childNode.Attributes != null)
                {
                    Dictionary<string, string> dict=new Dictionary<string, string>();
                    // Walks the attributes from last to first; the order has no effect here
                    // because nothing is removed.
                    for (int i = (childNode.Attributes.Count - 1); i >= 0; i += -1)
                    {
                        XmlAttribute attribute = childNode.Attributes[i];

                        // Drops the "ows_" prefix and the encoded space "_x0020_". For example,
                        // "ows_File_x0020_Type" becomes "FileType". If two stripped names collide,
                        // Add throws ArgumentException.
                        var keyName = attribute.Name.Replace("ows_", String.Empty).Replace("_x0020_", String.Empty);
                        
                        dict.Add(keyName,attribute.Value);
                    }

                    // Rows without these attributes, such as folders, get an empty file type and a
                    // size of "0" so every dictionary has both keys.
                    if(!dict.ContainsKey("FileType")) dict.Add("FileType",String.Empty); 
                    if(!dict.ContainsKey("FileSizeDisplay")) dict.Add("FileSizeDisplay","0");

                    docLibraryData.Add(dict);
                }
            }

            foreach (var data in docLibraryData)
            {
                var node = DocumentLibraryData.CreateDocumentLibraryNode(data);
                docLibraryNodes.Add(node);
            }


            return docLibraryNodes;
        }

       

        /// <summary>
        /// Runs GetListItems and strips from every row any attribute whose name, without "ows_",
        /// does not appear in quotes in viewFields. The rowset is edited in place and returned.
        /// </summary>
        public XmlNode GetListData(string listName, string viewName, XmlNode query, XmlNode viewFields, string rowLimit, XmlNode queryOptions, string webId)
        {
            var listItemsElement = this._lists.GetListItems(listName, viewName,query,viewFields,rowLimit,queryOptions,webId);

            XmlNamespaceManager nsmgr = new XmlNamespaceManager(listItemsElement.OwnerDocument.NameTable);
            nsmgr.AddNamespace("rs", "urn:schemas-microsoft-com:rowset");
            var data = listItemsElement.SelectSingleNode("rs:data", nsmgr);

            // The check is a substring search of the serialized field list. For example,
            // "ows_Title" becomes "\"Title\"", which matches Name="Title" in a FieldRef, and would
            // also match any other attribute value equal to Title.
            string viewFieldsSelected = viewFields.InnerXml;

            foreach (XmlNode childNode in data.ChildNodes)
            {
                if (childNode.Attributes != null)
                {
                    // Runs backwards because removing an attribute shifts the indexes of those
                    // after it. A forward loop would skip the attribute following each one
                    // removed.
                    for (int i = (childNode.Attributes.Count - 1); i >= 0; i += -1)
                    {
                        XmlAttribute attribute = childNode.Attributes[i];
                        var keyName = "\"" + attribute.Name.Replace("ows_", String.Empty) + "\"";

                        if (!viewFieldsSelected.Contains(keyName))
                        {
                            childNode.Attributes.Remove(attribute);
                        }
                    }
                }
            }

            return listItemsElement;
        }



     


        /// <summary>
        /// Empty until a Connect fails; it keeps the last failure message even after a later
        /// success.
        /// </summary>
        public string ConnectionError { get { return this._connectionError; }}

        /// <summary>
        /// Releases nothing; the wrappers stay assigned and usable.
        /// </summary>
        public void Close()
        {
            
        }

        /// <summary>
        /// Returns the first Set-Cookie value that starts with name, including any attributes after
        /// the cookie pair. The match is by prefix, so another cookie whose name begins with the
        /// same text could match first. If the response has no Set-Cookie header at all, GetValues
        /// returns null and the loop throws NullReferenceException.
        /// </summary>
        private string GetCookieByName(WebHeaderCollection headers, string name)
        {
            var cookieHeaders = headers.GetValues("Set-Cookie");
            var cookie = string.Empty;
            foreach (var item in cookieHeaders)
            {
                if (item.StartsWith(name))
                {
                    cookie = item;
                    break;
                }
            }

            if (String.IsNullOrEmpty(cookie))
            {
                throw(new Exception(String.Format("'{0}' cookie not found.",name)));
            }

            return cookie;
        }

        /// <summary>
        /// Builds a POST to the sign-in form at the root of baseUrl's host, with the token's text
        /// as the body. Redirects are not followed, so the caller can read Set-Cookie from this
        /// response and handle a 301 itself.
        /// </summary>
        private HttpWebRequest GetRequest(XmlNode node, string baseUrl)
        {
           
            HttpWebRequest myHttpWebRequest = (HttpWebRequest)WebRequest.Create(String.Format("{0}/_forms/default.aspx?wa=wsignin1.0", new Uri(baseUrl).GetLeftPart(UriPartial.Authority)));
            myHttpWebRequest.Method = "POST";
            myHttpWebRequest.AllowAutoRedirect = false;
            // Writing the body here means the request is ready to send; the caller triggers it
            // with GetResponse.
            using (Stream outputStream = myHttpWebRequest.GetRequestStream())
            {
                var bytes = Encoding.UTF8.GetBytes(node.InnerText);
                outputStream.Write(bytes, 0, bytes.Length);
            }
            return myHttpWebRequest;

        }

        /// <summary>
        /// Serializes a document as indented XML without a declaration. It is used to append a
        /// service response to an exception message.
        /// </summary>
        public string AddFormattingToXml(XmlDocument doc)
        {
            using (StringWriter sw = new StringWriter(System.Globalization.CultureInfo.InvariantCulture))
            {
                using (XmlWriter xtw = XmlWriter.Create(sw, GetDefaultXmlSettings()))
                {
                    doc.Save(xtw);
                }
                return sw.ToString();
            }
        }

        public XmlWriterSettings GetDefaultXmlSettings()
        {
            return new XmlWriterSettings
            {
                OmitXmlDeclaration = true,
                Indent = true,
            };
        }

        /// <summary>
        /// Sends a GET, or a SOAP 1.2 POST when soapMessage is not empty, waits up to 180 seconds,
        /// and parses the reply as XML. GetResponse throws WebException on HTTP error statuses, so
        /// error bodies are never parsed here.
        /// </summary>
        public XmlDocument GetSoapResponseXml(string url, WebHeaderCollection headers, string soapMessage)
        {


            XmlDocument doc = new XmlDocument();
            WebRequest request = WebRequest.Create(url);
            request.Method = "GET";
            request.Timeout = 180000;
            if (headers != null)
            {
                request.Headers.Add(headers);
            }
            if (!string.IsNullOrEmpty(soapMessage))
            {
                request.Method = "POST";
                request.ContentType = "application/soap+xml; charset=UTF-8";
                using (Stream outputStream = request.GetRequestStream())
                {
                    byte[] bytes = Encoding.UTF8.GetBytes(soapMessage);
                    outputStream.Write(bytes, 0, bytes.Length);
                }
            }
            using (WebResponse response = request.GetResponse())
            {
                doc.Load(response.GetResponseStream());
            }

            return doc;
        }

        /// <summary>
        /// Federated sign-in. It reads the metadata document at mexUrl, finds the username WS-Trust
        /// endpoint, and trades the escaped user name and password there for a SAML assertion. It
        /// then sends that assertion to the Microsoft Online security token service, asking for a
        /// token that applies to ServerURL. The final response is returned for GetTokenCookie to
        /// search.
        /// </summary>
        private XmlDocument AuthenticateUsingDelegate(string mexUrl)
        {
            XmlDocument xml = GetSoapResponseXml(mexUrl, null, null);
            XmlNamespaceManager nsmgr = new XmlNamespaceManager(xml.NameTable);
            nsmgr.AddNamespace("wsdl", "http://schemas.xmlsoap.org/wsdl/");
            nsmgr.AddNamespace("ad", "http://www.w3.org/2005/08/addressing");
            // Only the port with this exact binding name is accepted. If it is missing, the
            // exception includes the formatted metadata.
            XmlNode node = xml.DocumentElement.SelectSingleNode("wsdl:service/wsdl:port[@name='UserNameWSTrustBinding_IWSTrustFeb2005Async']/ad:EndpointReference/ad:Address", nsmgr);
            if (node == null)
            {
                throw new InvalidOperationException("Unable to find token service address." + Environment.NewLine + this.AddFormattingToXml(xml));
            }
            string tokenServiceUrl = node.InnerText;
            // The ":To", ":user" and ":endpoint" parts are format specifiers, and string arguments
            // ignore them, so the plain values are inserted. SecurityElement.Escape replaces
            // characters such as < and & in the credentials so the envelope stays well-formed XML.
            string soapMessage = String.Format(@"
				<s:Envelope xmlns:s=""http://www.w3.org/2003/05/soap-envelope""
				  xmlns:a=""http://www.w3.org/2005/08/addressing""
				  xmlns:u=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"">
					<s:Header>
						<a:Action s:mustUnderstand=""1"">http://schemas.xmlsoap.org/ws/2005/02/trust/RST/Issue</a:Action>
						<a:ReplyTo>
							<a:Address>http://www.w3.org/2005/08/addressing/anonymous</a:Address>
						</a:ReplyTo>
						<a:To s:mustUnderstand=""1"">{0:To}</a:To>
						<o:Security s:mustUnderstand=""1""
						  xmlns:o=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"">{1}
						</o:Security>
					</s:Header>
					<s:Body>
						<t:RequestSecurityToken xmlns:t=""http://schemas.xmlsoap.org/ws/2005/02/trust"">
							<wsp:AppliesTo xmlns:wsp=""http://schemas.xmlsoap.org/ws/2004/09/policy"">
								<a:EndpointReference>
									<a:Address>{2:endpoint}</a:Address>
								</a:EndpointReference>
							</wsp:AppliesTo>
							<t:KeyType>http://schemas.xmlsoap.org/ws/2005/05/identity/NoProofKey</t:KeyType>
							<t:RequestType>http://schemas.xmlsoap.org/ws/2005/02/trust/Issue</t:RequestType>
							<t:TokenType>urn:oasis:names:tc:SAML:1.0:assertion</t:TokenType>
						</t:RequestSecurityToken>
					</s:Body>
				</s:Envelope>
				", tokenServiceUrl, String.Format(@"
				<o:UsernameToken>
					<o:Username>{0:user}</o:Username>
					<o:Password>{1:pwd}</o:Password>
				</o:UsernameToken>
			", SecurityElement.Escape(this.ServerUserName), SecurityElement.Escape(this.ServerPassword)), "urn:federation:MicrosoftOnline");

            xml = GetSoapResponseXml(tokenServiceUrl, null, soapMessage);
            nsmgr = new XmlNamespaceManager(xml.NameTable);
            nsmgr.AddNamespace("S", "http://www.w3.org/2003/05/soap-envelope");
            nsmgr.AddNamespace("wst", "http://schemas.xmlsoap.org/ws/2005/02/trust");
            nsmgr.AddNamespace("saml", "urn:oasis:names:tc:SAML:1.0:assertion");
            // The assertion is looked for directly under the SOAP body of the response. If it is
            // absent, the formatted response is put into the exception message.
            XmlNode node2 = xml.DocumentElement.SelectSingleNode("S:Body/wst:RequestSecurityTokenResponse/wst:RequestedSecurityToken/saml:Assertion", nsmgr);
            if (node2 == null)
            {
                throw new Exception("Delegate token node not found." + Environment.NewLine + this.AddFormattingToXml(xml));
            }
            // Second request: the whole assertion element goes verbatim into the Security header,
            // and AppliesTo names the SharePoint site URL.
            soapMessage = String.Format(@"
				<s:Envelope xmlns:s=""http://www.w3.org/2003/05/soap-envelope""
				  xmlns:a=""http://www.w3.org/2005/08/addressing""
				  xmlns:u=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"">
					<s:Header>
						<a:Action s:mustUnderstand=""1"">http://schemas.xmlsoap.org/ws/2005/02/trust/RST/Issue</a:Action>
						<a:ReplyTo>
							<a:Address>http://www.w3.org/2005/08/addressing/anonymous</a:Address>
						</a:ReplyTo>
						<a:To s:mustUnderstand=""1"">{0:To}</a:To>
						<o:Security s:mustUnderstand=""1""
						  xmlns:o=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"">{1}
						</o:Security>
					</s:Header>
					<s:Body>
						<t:RequestSecurityToken xmlns:t=""http://schemas.xmlsoap.org/ws/2005/02/trust"">
							<wsp:AppliesTo xmlns:wsp=""http://schemas.xmlsoap.org/ws/2004/09/policy"">
								<a:EndpointReference>
									<a:Address>{2:endpoint}</a:Address>
								</a:EndpointReference>
							</wsp:AppliesTo>
							<t:KeyType>http://schemas.xmlsoap.org/ws/2005/05/identity/NoProofKey</t:KeyType>
							<t:RequestType>http://schemas.xmlsoap.org/ws/2005/02/trust/Issue</t:RequestType>
							<t:TokenType>urn:oasis:names:tc:SAML:1.0:assertion</t:TokenType>
						</t:RequestSecurityToken>
					</s:Body>
				</s:Envelope>
				", "https://login.microsoftonline.com/extSTS.srf", node2.OuterXml, this.ServerURL);
            return GetSoapResponseXml("https://login.microsoftonline.com/extSTS.srf", null, soapMessage);
        }

        /// <summary>
        /// Produces the cookie string used for online deployments. A realm lookup decides between
        /// the federated path and a direct username-token request. The returned BinarySecurityToken
        /// is then posted to the site's sign-in form, and the FedAuth and rtFa cookies from the
        /// reply are returned as "FedAuth...; rtFa...".
        /// </summary>
        private string GetTokenCookie()
        {
            XmlDocument xml = GetSoapResponseXml(string.Format(@"https://login.microsoftonline.com/GetUserRealm.srf?login={0}&xml=1", SecurityElement.Escape(this.ServerUserName)), null, null);
            XmlNamespaceManager nsmgr;
            // NameSpaceType is read relative to the root element. If the reply lacks it,
            // SelectSingleNode returns null and the property access throws NullReferenceException.
            if (xml.DocumentElement.SelectSingleNode("NameSpaceType").InnerText == "Federated")
            {
                string mexUrl = xml.DocumentElement.SelectSingleNode("MEXURL").InnerText;
                xml = AuthenticateUsingDelegate(mexUrl);
            }
            else
            {
                // Managed accounts send the escaped user name and password straight to the online
                // token service, with AppliesTo set to ServerURL.
                string soapMessage = String.Format(@"
				<s:Envelope xmlns:s=""http://www.w3.org/2003/05/soap-envelope""
				 xmlns:a=""http://www.w3.org/2005/08/addressing""
				  xmlns:u=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"">
					<s:Header>
						<a:Action s:mustUnderstand=""1"">http://schemas.xmlsoap.org/ws/2005/02/trust/RST/Issue</a:Action>
						<a:ReplyTo>
							<a:Address>http://www.w3.org/2005/08/addressing/anonymous</a:Address>
						</a:ReplyTo>
						<a:To s:mustUnderstand=""1"">https://login.microsoftonline.com/extSTS.srf</a:To>
						<o:Security s:mustUnderstand=""1""
						  xmlns:o=""http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"">
							<o:UsernameToken>
								<o:Username>{0:user}</o:Username>
								<o:Password>{1:pwd}</o:Password>
							</o:UsernameToken>
						</o:Security>
					</s:Header>
					<s:Body>
						<t:RequestSecurityToken xmlns:t=""http://schemas.xmlsoap.org/ws/2005/02/trust"">
							<wsp:AppliesTo xmlns:wsp=""http://schemas.xmlsoap.org/ws/2004/09/policy"">
								<a:EndpointReference>
									<a:Address>{2:endpoint}</a:Address>
								</a:EndpointReference>
							</wsp:AppliesTo>
							<t:KeyType>http://schemas.xmlsoap.org/ws/2005/05/identity/NoProofKey</t:KeyType>
							<t:RequestType>http://schemas.xmlsoap.org/ws/2005/02/trust/Issue</t:RequestType>
							<t:TokenType>urn:oasis:names:tc:SAML:1.0:assertion</t:TokenType>
						</t:RequestSecurityToken>
					</s:Body>
				</s:Envelope>
				", SecurityElement.Escape(this.ServerUserName), SecurityElement.Escape(this.ServerPassword), this.ServerURL);
                xml = GetSoapResponseXml("https://login.microsoftonline.com/extSTS.srf", null, soapMessage);
            }
            nsmgr = new XmlNamespaceManager(xml.NameTable);
            nsmgr.AddNamespace("S", "http://www.w3.org/2003/05/soap-envelope");
            nsmgr.AddNamespace("wst", "http://schemas.xmlsoap.org/ws/2005/02/trust");
            nsmgr.AddNamespace("wsse", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd");
            // The token is looked for under the SOAP body of the final response from either path.
            XmlNode node = xml.SelectSingleNode("S:Envelope/S:Body/wst:RequestSecurityTokenResponse/wst:RequestedSecurityToken/wsse:BinarySecurityToken", nsmgr);
            if (node == null)
            {
                throw new InvalidOperationException("Unable to find token" + Environment.NewLine + this.AddFormattingToXml(xml));
            }

            using (HttpWebResponse response = (HttpWebResponse)GetRequest(node, this.ServerURL).GetResponse())
            {
                // Only a 301 is followed, and only once: the token is posted again to the Location
                // URL and the cookies are read from that reply. Any other status reads the cookies
                // from the first reply.
                if (response.StatusCode == HttpStatusCode.MovedPermanently)
                {
                    using (HttpWebResponse response2 = (HttpWebResponse)GetRequest(node, response.Headers["Location"]).GetResponse())
                    {
                        // Both lookups throw if either cookie is missing, so a returned string
                        // always contains both cookies.
                        return String.Format("{0}; {1}", GetCookieByName(response2.Headers, "FedAuth"), GetCookieByName(response2.Headers, "rtFa"));
                    }
                }

                return String.Format("{0}; {1}", GetCookieByName(response.Headers, "FedAuth"), GetCookieByName(response.Headers, "rtFa"));
            }
        }

    }
}
