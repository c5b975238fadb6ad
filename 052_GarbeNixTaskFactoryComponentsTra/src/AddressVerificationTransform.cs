/*
 * Implements a SQL Server Integration Services data flow transform that sends each row's firm,
 * address, city, state and zip values to a Verifier, then routes the row by the match result. At
 * design time, SetupComponent builds one input and four outputs in a fixed order: verified,
 * unverified, error and multiple-address. It also creates the custom properties that name the
 * source columns, and Validate checks those properties, two registry directories and the
 * z4cxlog.dat file. SetupForExecute copies that file into a temporary directory, opens the
 * Verifier and caches buffer indexes in dictionaries, which ProcessBuffer, SetBufferData and
 * AddMultipleAddressInfo then read for every row. PrimeOutput captures the asynchronous
 * multiple-address buffer, FinalizeInput closes it, and PostExecute disposes the Verifier and
 * removes the temporary copy.
 */
#region Namespaces

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Permissions;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Microsoft.Win32;
using GarbeNix.Common.AddressVerification;
using Zip4Wrapper = GarbeNix.Common.AddressVerification.Zip4Wrapper;
using GarbeNix.TaskFactory.Components;

#endregion

namespace GarbeNix.TaskFactory.Components.Transforms.AddressVerification
{
    /// <summary>
    /// Registers the class as a pipeline transform. The designer loads the editor type named in
    /// UITypeName, and the display name matches the value InitialName returns.
    /// </summary>
    [
        ComVisible(false),
        EditorBrowsable(EditorBrowsableState.Never),
        DtsPipelineComponent(
            DisplayName = "TF Address Verification Transform",
            LocalizationType = typeof(AddressVerificationTransform),
            ComponentType = ComponentType.Transform,
            CurrentVersion = 1,
            IconResource = "GarbeNix.TaskFactory.AddressVerification.Resources.AddressVerification.ico",
            UITypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.AddressVerification.AddressVerificationTransformUI, GarbeNix.TaskFactory.AddressVerification130.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=32c100312cbb7208")
    ]
    public class AddressVerificationTransform : ComponentBase
    {
        #region Constants

        /// <summary>
        /// Full registry path including the hive, which Registry.GetValue needs. Its AmsDirectory
        /// value must name the folder holding z4cxlog.dat. Its AmsDbDirectory value must name the
        /// folder whose ams, dpv, lacslink and suitelink subfolders are passed to Verifier.Open.
        /// </summary>
        private const string StrUspsRegistryKey = @"HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory";
        /// <summary>
        /// Error code passed to FireErrorWithArgs and PipelineComponentHResultException for open
        /// failures, access violations, unverifiable addresses and per-row failures.
        /// </summary>
        private const int UnspecifiedErrorCode = -1073548540;
        /// <summary>
        /// Second code, fired together with the component's identification string when the input's
        /// error disposition is set to fail the component.
        /// </summary>
        private const int ComponentFailureErrorCode = -1071607559;
        #endregion

        #region Variables
        /// <summary>
        /// Opened in SetupForExecute, used by ProcessBuffer for every row, and disposed in
        /// PostExecute. PostExecute checks for null because the field stays null if execution setup
        /// never reached the open.
        /// </summary>
        private Verifier _verifier;
        /// <summary>
        /// Columns that are used as an input for the Address Match system
        /// </summary>
        private Dictionary<string, int> _inputIndexes;
        /// <summary>
        /// Output buffer used to output addresses
        /// </summary>
        private PipelineBuffer _multipleAddressBuffer;
        /// <summary>
        /// Columns in multiple address output
        /// </summary>
        private Dictionary<string, int> _multipleAddressOutputColumnIndexes;
        /// <summary>
        /// Output columns on the verified output
        /// </summary>
        private Dictionary<string, int> _outputColumnIndexes;


        /// <summary>
        /// Read once in SetupForExecute from the 'Unverifiable Address Behavior' property.
        /// AddFailedRecord switches on it for every row whose response is neither an exact nor a
        /// default match.
        /// </summary>
        private UnverifiedAddressBehavior _unverifiedAddressBehavior;

        #region Used to store buffer column index for error columns

        /// <summary>
        /// Buffer index of the error output's ErrorDescription column. It stays -1 when the lookup
        /// in SetupForExecute fails, and ProcessBuffer then skips writing the message.
        /// </summary>
        private int _errorColumnIndex = -1;
        /// <summary>
        /// This field and its neighbours _outputId, _outputTwoId and _multipleAddressOutputId are
        /// output IDs taken from OutputCollection positions 0 to 3 in SetupForExecute. Rows are
        /// directed using these IDs, and PrimeOutput matches the multiple-address ID to find its
        /// buffer.
        /// </summary>
        private int _errorOutputId = -1;
        /// <summary>
        /// Holds a lineage ID, not a buffer index: that of the first input column, which
        /// DirectErrorRow receives as the column reported for a redirected row.
        /// </summary>
        private int _idSelectedOutputColumnIndex = -1;
        private int _multipleAddressOutputId = -1;
        private int _outputId = -1;
        private int _outputTwoId = -1;
        /// <summary>
        /// Buffer index of the unverified output's WhyInvalid column. It is -1 when not found, and
        /// AddFailedRecord then leaves the column alone.
        /// </summary>
        private int _whyInvalidIndex = -1;
        /// <summary>
        /// Despite the name, holds the full path of the copied z4cxlog.dat file inside a random
        /// temp directory. PostExecute deletes this file and then its parent directory.
        /// </summary>
        private string _zipFileDirectory = string.Empty;
        #endregion

        #endregion

        /// <summary>
        /// All metadata is built in SetupComponent and all runtime state in SetupForExecute, so the
        /// constructor has nothing to do.
        /// </summary>
        public AddressVerificationTransform()
        {
        }

        #region Properties

        /// <summary>
        /// Default description and name for a newly added instance of the component.
        /// </summary>
        protected override string InitialDescription
        {
            get { return "Verifies address using the USPS Address match system"; }
        }

        protected override string InitialName
        {
            get { return "TF Address Verification Transform"; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Releases the Verifier, then removes the temporary copy of z4cxlog.dat. The file is
        /// deleted before its folder because Directory.Delete without the recursive flag only
        /// removes an empty directory. An IOException from either step is reported as a warning
        /// instead of being thrown, so the run can still finish through base.PostExecute.
        /// </summary>
        public override void PostExecute()
        {
            if (_verifier != null) _verifier.Dispose();

            try
            {
                File.Delete(_zipFileDirectory);
            }
            catch (IOException)
            {
                FireWarning(string.Format(CultureInfo.InvariantCulture, "Could not delete file '{0}'", _zipFileDirectory));
            }

            try
            {
                // Path.GetDirectoryName strips the file name, leaving the random directory that
                // SetupForExecute created under the temp path.
                Directory.Delete(Path.GetDirectoryName(_zipFileDirectory));
            }
            catch (IOException)
            {
                FireWarning(string.Format(CultureInfo.InvariantCulture, "Could not delete directory '{0}'", Path.GetDirectoryName(_zipFileDirectory)));
            }


            base.PostExecute();
        }

        /// <summary>
        /// Receives the buffers of the asynchronous outputs before rows flow, and keeps only the
        /// one whose ID matches the multiple-address output cached in SetupForExecute. If that ID
        /// is not among outputIDs, the field stays null, and AddMultipleAddressInfo and
        /// FinalizeInput then do nothing.
        /// </summary>
        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
        {
            for (int i = 0; i < outputs; i++)
            {
                if (outputIDs[i] == _multipleAddressOutputId)
                    _multipleAddressBuffer = buffers[i];
            }
        }

        /// <summary>
        /// Checks run in a fixed order and the first failure returns. Stale input columns ask for
        /// new metadata, a wrong input count is reported as corrupt, and every other problem as
        /// broken. Only Address1, City, State and Zip must be set. Address2 and Firm Name may stay
        /// empty, because DoesColumnExist lets an unset property pass.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            // Check for a valid license
            GarbeNix.TaskFactory.Licensing.CheckLicense("IsAddressVerificationTransformEnabled");

            if (!ComponentMetaData.AreInputColumnsValid)
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;

            bool cancel;
            // Every later lookup uses InputCollection[0], so anything other than exactly one input
            // stops validation here.
            if (ComponentMetaData.InputCollection.Count != 1)
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "An input source needs to be added.", "", 0, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // Check to make sure that the properties have values
            if (!MetadataHelpers.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection["Address1 Source Column"]))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the address1 info is not defined. ", "", 0, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!MetadataHelpers.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection["City Source Column"]))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the city info is not defined. ", "", 0, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!MetadataHelpers.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection["State Source Column"]))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the state info is not defined. ", "", 0, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!MetadataHelpers.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection["Zip Source Column"]))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the zip code info is not defined. ", "", 0, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // These checks confirm that a mapped lineage ID still names a selected input column. A
            // property that is unset or holds no positive number passes.
            if (!DoesColumnExist("Address1 Source Column"))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column mapped to address1 data source could be found.", "", 0, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!DoesColumnExist("Address2 Source Column"))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column mapped to address2 data source could be found.", "", 0, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!DoesColumnExist("City Source Column"))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column mapped to city data source could be found.", "", 0, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!DoesColumnExist("State Source Column"))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column mapped to state data source could be found.", "", 0, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!DoesColumnExist("Zip Source Column"))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column mapped to zip code data source could be found.", "", 0, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!DoesColumnExist("Firm Name Source Column"))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column mapped to firm name data source could be found.", "", 0, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Check to see if the registry keys are defined
            if (!(DoesRegistryExist("AmsDirectory") & DoesRegistryExist("AmsDbDirectory")))
                return DTSValidationStatus.VS_ISBROKEN;

            // Get registry values to for locations
            string ams = Path.Combine(Registry.GetValue(StrUspsRegistryKey, "AmsDirectory", string.Empty).ToString(), "z4cxlog.dat");
            // The registry check above uses a single &, so both DoesRegistryExist calls run and
            // each missing entry gets its own error in one pass. Here only z4cxlog.dat is checked.
            // The database subfolders are first touched when the Verifier is opened.
            if (!File.Exists(ams))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "Missing the z4cxlog.dat file. This file should be located here '{0}'.", ams), "", 0, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            return DTSValidationStatus.VS_ISVALID;
        }

        #endregion

        #region Execute Methods

        /// <summary>
        /// Runs once the input has delivered all rows. Marking the end of rowset on the
        /// multiple-address buffer lets components attached to that asynchronous output finish. A
        /// COMException from SetEndOfRowset is swallowed and the method simply returns.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
            try
            {
                if (_multipleAddressBuffer != null)
                    _multipleAddressBuffer.SetEndOfRowset();
            }
            catch (COMException err)
            {
                return;
            }
        }

        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Without this attribute, the runtime does not deliver AccessViolationException to managed
        /// catch blocks, and the catch for it below would not run.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            // Verified rows go through SetBufferData and other results through AddFailedRecord. A
            // row that throws is failed, redirected or ignored according to the input's error row
            // disposition.
            while (buffer.NextRow())
            {
                try
                {
                    // A -1 entry in _inputIndexes makes GetStringData return an empty string. An
                    // empty Address1 therefore covers an unmapped column as well as a blank or
                    // NULL cell.
                    string address1 = GetStringData(buffer, _inputIndexes["Address1"]);
                    if (string.IsNullOrEmpty(address1))
                    {
                        // This exception falls to the generic catch below, so an empty Address1
                        // follows the input's error row disposition, not the unverified-address
                        // behavior.
                        throw new Exception("Address1 data is null.");
                    }

                    if (DebugMode)
                    {
                        bool fireAgain = false;
                        ComponentMetaData.FireInformation(0, ComponentMetaData.Name + " - AddressData", address1, "", 0, ref fireAgain);
                    }

                    string firmName = GetStringData(buffer, _inputIndexes["FirmName"]);
                    string address2 = GetStringData(buffer, _inputIndexes["Address2"]);
                    string city = GetStringData(buffer, _inputIndexes["City"]);
                    string zipCode = GetStringData(buffer, _inputIndexes["ZipCode"]);
                    string state = GetStringData(buffer, _inputIndexes["State"]);

                    // Every argument is a string and never null, because GetStringData substitutes
                    // an empty string for unmapped columns and NULL cells.
                    VerficationResult result = _verifier.VerifyAddress(firmName, address1, address2, city, state, zipCode);

                    // Only exact and default matches count as verified. Every other response code,
                    // a multiple response included, takes the unverified path.
                    if (result.ResponseCode == Zip4Wrapper.AddressInquiryResponseCode.ExactMatch || result.ResponseCode == Zip4Wrapper.AddressInquiryResponseCode.DefaultMatch)
                    {
                        SetBufferData(buffer, result);
                    }
                    else
                    {
                        // Under the FailComponent behavior, AddFailedRecord throws, so candidate
                        // addresses are written only when unverified rows are redirected or
                        // ignored.
                        AddFailedRecord(buffer, result);

                        // If found multiple add the addresses
                        if (result.ResponseCode == Zip4Wrapper.AddressInquiryResponseCode.MultipleResponse)
                        {
                            AddMultipleAddressInfo(result);
                        }
                    }
                }
                catch (AccessViolationException accessEx)
                {
                    // An access violation from the matching system stops the whole run whatever
                    // the error disposition, after logging the message as an error.
                    string errorMessage =
                        string.Format(CultureInfo.InvariantCulture,
                            "Could not access the USPS Address Verification system. It threw an access violation exception. This is usually caused by not being able to access the Z4CXLogLocation. Error details: {0}",
                            accessEx.Message);

                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(UnspecifiedErrorCode, out cancel, errorMessage);

                    throw new PipelineComponentHResultException(errorMessage, UnspecifiedErrorCode);
                }
                catch (PipelineComponentHResultException)
                {
                    // Rethrown unchanged so errors already raised, such as the FailComponent path
                    // in AddFailedRecord, are not caught by the generic handler below and treated
                    // as an ordinary row error.
                    throw;
                }
                catch (Exception err)
                {
                    // SetupComponent sets this disposition to RD_FailComponent by default. Users
                    // may switch it to redirect or ignore.
                    switch (ComponentMetaData.InputCollection[0].ErrorRowDisposition)
                    {
                        case DTSRowDisposition.RD_FailComponent:
                            bool cancel;
                            ErrorSupport.FireErrorWithArgs(UnspecifiedErrorCode, out cancel, DebugMode ? err.ToString() : err.Message);
                            ErrorSupport.FireErrorWithArgs(ComponentFailureErrorCode, out cancel, ComponentMetaData.IdentificationString);
                            // Two errors are fired first: the exception text (the full ToString in
                            // debug mode) and then the component's identification string.
                            throw new PipelineComponentHResultException(ComponentFailureErrorCode);

                        case DTSRowDisposition.RD_RedirectRow:
                            // The message goes into ErrorDescription only if that column was
                            // found. DirectErrorRow then sends the row to the error output with
                            // the exception's HRESULT and the cached first-column lineage ID.
                            if (_errorColumnIndex > -1) buffer[_errorColumnIndex] = err.Message;
                            int errCode = Marshal.GetHRForException(err);
                            buffer.DirectErrorRow(_errorOutputId, errCode, _idSelectedOutputColumnIndex);
                            break;

                        // The failure is only logged, and only in debug mode. The loop continues
                        // with the next row.
                        case DTSRowDisposition.RD_IgnoreFailure:
                            if (DebugMode)
                            {
                                bool fireAgain = false;
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "An error was ignored:" + err.Message, "", 0, ref fireAgain);
                            }
                            break;
                    }
                }
            }
        }

        #endregion

        #region Design Methods

        /// <summary>
        /// Builds the metadata in an order other code depends on. Outputs land at positions 0
        /// (verified), 1 (unverified), 2 (error) and 3 (multiple-address), and SetupForExecute, the
        /// two column setters and GetMultipleAddressMetaCols read them by those positions.
        /// </summary>
        protected override void SetupComponent()
        {
            // Dispositions let the input's ErrorRowDisposition choose between failing, redirecting
            // and ignoring. The catch block in ProcessBuffer switches on that choice.
            ComponentMetaData.UsesDispositions = true;

            // Create the input
            IDTSInput100 input = ComponentMetaData.InputCollection.New();
            input.Name = "Input";
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;
            // HasSideEffects keeps the data flow engine from removing the component when none of
            // its outputs are attached.
            input.HasSideEffects = true;

            // Create the verified address output
            IDTSOutput100 verifiedOutput = ComponentMetaData.OutputCollection.New();
            verifiedOutput.Name = "Verified Address Output";
            // Both result outputs are synchronous with the input and share exclusion group 1. They
            // therefore use the input's buffer, and a row reaches one of them only through
            // DirectRow.
            verifiedOutput.SynchronousInputID = input.ID;
            verifiedOutput.ExclusionGroup = 1;
            verifiedOutput.ErrorOrTruncationOperation = "Address1";
            verifiedOutput.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;

            // Create the unverified output
            IDTSOutput100 unverifiedOutput = ComponentMetaData.OutputCollection.New();
            unverifiedOutput.Name = "Unverified Address Output";
            unverifiedOutput.SynchronousInputID = input.ID;
            unverifiedOutput.ExclusionGroup = 1;

            // WhyInvalid receives the verification footer text for unverified rows.
            // SetupForExecute finds the column by this name, so renaming it leaves the column
            // unwritten.
            IDTSOutputColumn100 whyInvalidColumn = unverifiedOutput.OutputColumnCollection.New();
            whyInvalidColumn.Name = "WhyInvalid";
            whyInvalidColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            // Create the error output
            AddErrorOutput("Error Output", input.ID, 1);

            // AddErrorOutput has just appended the third output, so position 2 is the error
            // output. SetupForExecute looks up ErrorDescription there by name.
            IDTSOutputColumn100 errorDescriptionCol = ComponentMetaData.OutputCollection[2].OutputColumnCollection.New();
            errorDescriptionCol.Name = "ErrorDescription";
            errorDescriptionCol.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            // Create the multiple address output
            IDTSOutput100 multipleAddressOutput = ComponentMetaData.OutputCollection.New();
            // No SynchronousInputID is set, so this output is asynchronous and gets its own buffer
            // in PrimeOutput. One input row can produce several rows here.
            multipleAddressOutput.Name = "Multiple Address Output";

            // The verified output gets the result columns and the multiple-address output the
            // candidate columns. Then the source-column and behavior properties are created.
            AddOutputColumns(verifiedOutput);
            AddMultipleAddressColumns(multipleAddressOutput);
            AddDesignTimeProperties();
        }

        /// <summary>
        /// Allows the AccessViolationException catch around Verifier.Open to run.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void SetupForExecute()
        {
            try
            {
                // Looked up in the input's buffer because the error output is synchronous with the
                // input. A failed lookup is swallowed and the index stays -1.
                _errorColumnIndex =
                    BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer,
                    ComponentMetaData.OutputCollection[2].OutputColumnCollection["ErrorDescription"].LineageID);
            }
            catch
            {

            }

            try
            {
                // Same approach for WhyInvalid on the unverified output at position 1. Failure
                // leaves -1, which AddFailedRecord checks before writing.
                _whyInvalidIndex =
                    BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer,
                    ComponentMetaData.OutputCollection[1].OutputColumnCollection["WhyInvalid"].LineageID);
            }
            catch
            {
            }

            // Get registry values to for locations
            string ams = Registry.GetValue(StrUspsRegistryKey, "AmsDirectory", string.Empty).ToString();
            // Registry.GetValue returns the empty default when a value is missing. Validate
            // reports that case before execution.
            string amsDb = Registry.GetValue(StrUspsRegistryKey, "AmsDbDirectory", string.Empty).ToString();


            // Setup the location of the copied z4cxlog file.
            string filePath = Path.Combine(ams, "z4cxlog.dat");
            // A random folder under the temp path gives each execution its own copy of
            // z4cxlog.dat. The folder is handed to Open, and PostExecute removes it afterwards.
            string randomFileName = Path.GetRandomFileName();
            string zipFileDirectoryPath = Path.Combine(Path.GetTempPath(), randomFileName);
            Directory.CreateDirectory(zipFileDirectoryPath);

            this._zipFileDirectory = Path.Combine(zipFileDirectoryPath, "z4cxlog.dat");

            // Copies without overwrite into the directory that was just created, so no file of
            // that name exists yet.
            File.Copy(filePath, _zipFileDirectory);

            // GetInstance receives the original AmsDirectory, while Open below receives the temp
            // directory holding the copy.
            _verifier = Verifier.GetInstance(ams);

            try
            {
                // Each database path ends in a separator. For example, an AmsDbDirectory of 'root'
                // gives 'root\ams\', 'root\dpv\', 'root\lacslink\' and 'root\suitelink\'.
                _verifier.Open(Path.Combine(amsDb, "ams\\"), Path.Combine(amsDb, "dpv\\"),
                    Path.Combine(amsDb, "lacslink\\"), Path.Combine(amsDb, "suitelink\\"), zipFileDirectoryPath);
               
            }
            catch (OpenConfigurationException err)
            {
                // An open failure is logged with the message, diagnostics, error, file and open
                // codes carried by the exception, and then stops execution.
                string errorMessage =
                    string.Format(CultureInfo.InvariantCulture,
                        "Could not open the USPS Address Verification system. Here are the details of the error received from the system. Error message: '{0}'. Diagnostics: '{1}'. Error Code (from z4Error): '{2}'. File Code: '{3}'. Code returned from open '{4}'",
                        err.Message, err.Diagnostics, err.ErrorCode, err.FileCode, err.OpenCode);

                bool cancel;
                ErrorSupport.FireErrorWithArgs(UnspecifiedErrorCode, out cancel, errorMessage);

                throw new PipelineComponentHResultException(errorMessage, UnspecifiedErrorCode);
            }
            catch (AccessViolationException Ex)
            {
                string errorMessage =
                    string.Format(CultureInfo.InvariantCulture,
                        "Could not open the USPS Address Verification system. It threw an access violation exception. This is usually caused by not being able to access the Z4CXLogLocation. Error details: {0}",
                        Ex.Message);

                bool cancel;
                ErrorSupport.FireErrorWithArgs(UnspecifiedErrorCode, out cancel, errorMessage);

                throw new PipelineComponentHResultException(errorMessage, UnspecifiedErrorCode);
            }

            // Each of these builds a new dictionary, replacing any left over from an earlier run.
            GetInputColumnIndexes();
            GetOutputColumnIndexes();
            GetMultipleOutputColumInformation();


            // Get the reference to the staticdata outputs and the errors outputs
            _outputId = ComponentMetaData.OutputCollection[0].ID;
            _outputTwoId = ComponentMetaData.OutputCollection[1].ID;
            _errorOutputId = ComponentMetaData.OutputCollection[2].ID;
            _multipleAddressOutputId = ComponentMetaData.OutputCollection[3].ID;
            // The first selected input column's lineage ID serves as the column argument to
            // DirectErrorRow for every redirected row.
            _idSelectedOutputColumnIndex = ComponentMetaData.InputCollection[0].InputColumnCollection[0].LineageID;

            // The property is read as an integer with 1 as the fallback, then cast to the enum
            // that AddFailedRecord switches on.
            _unverifiedAddressBehavior =
                (UnverifiedAddressBehavior)
                    MetadataHelpers.GetCustomPropertyValueInCollection(
                        ComponentMetaData.CustomPropertyCollection, "Unverifiable Address Behavior",
                        1);
        }

        protected override void UpgradeComponent(int version)
        {
        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        #endregion

        #region Design Methods

        /// <summary>
        /// Adds a column only if none with that name exists, so a repeated call for the same name
        /// returns early and the first definition wins. Length 0 is passed for the non-string
        /// types. Each column gets an AddressDataColumn tag, which GetVerifiedAddressMetaCols uses
        /// to map result fields to columns, and a ColumnBehavior of AddNewColumn.
        /// </summary>
        private static void AddDesignSpecificOutputColumn(IDTSOutput100 output, string name, int length, DataType type = DataType.DT_WSTR, int scale = 0)
        {
            if (MetadataHelpers.GetOutputColumnByName(output.OutputColumnCollection, name) != null)
                return;

            IDTSOutputColumn100 outCol = output.OutputColumnCollection.New();
            outCol.Name = name;
            outCol.SetDataTypeProperties(type, length, 0, 0, scale);

            // The mapping key lives in this property rather than in the column name, so a
            // verified-output column can be renamed and still receive its field.
            var adp = outCol.CustomPropertyCollection.New();
            adp.Name = "AddressDataColumn";
            adp.Value = name;

            var cp = outCol.CustomPropertyCollection.New();
            cp.Name = "ColumnBehavior";
            cp.Value = ColumnBehavior.AddNewColumn;
            cp.TypeConverter = typeof(ColumnBehavior).AssemblyQualifiedName;
        }

        /// <summary>
        /// String columns are 255 wide except State (3) and ZipCode (10). Flags are DT_BOOL. City
        /// and ResponseCode are requested twice; the repeat calls return early, so ResponseCode
        /// stays DT_I1 rather than a 255-wide string.
        /// </summary>
        private static void AddOutputColumns(IDTSOutput100 output)
        {
            AddDesignSpecificOutputColumn(output, "AddressLine1", 255);
            AddDesignSpecificOutputColumn(output, "AddressLine2", 255);
            AddDesignSpecificOutputColumn(output, "City", 255);
            AddDesignSpecificOutputColumn(output, "State", 3);
            AddDesignSpecificOutputColumn(output, "ZipCode", 10);
            AddDesignSpecificOutputColumn(output, "ResponseCode", 0, DataType.DT_I1);
            AddDesignSpecificOutputColumn(output, "AbbreviatedCity", 255);
            AddDesignSpecificOutputColumn(output, "AddressComponentChanged", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "AddressKey", 255);
            AddDesignSpecificOutputColumn(output, "AddressNotFound", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "AddressStandardized", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "AllOrPartFirmLineUsedForAddressLine", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "BetterAddressExists", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "CarrierRoute", 255);
            AddDesignSpecificOutputColumn(output, "CarrierRouteRateSortIndicator", 255);
            AddDesignSpecificOutputColumn(output, "City", 255);
            AddDesignSpecificOutputColumn(output, "CityStateCorrected", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "CountyCode", 255);
            AddDesignSpecificOutputColumn(output, "DeliveryPoint", 255);
            AddDesignSpecificOutputColumn(output, "FirmName", 255);
            AddDesignSpecificOutputColumn(output, "FirstPostDirection", 255);
            AddDesignSpecificOutputColumn(output, "FirstPreDirection", 255);
            AddDesignSpecificOutputColumn(output, "FirstSuffix", 255);
            AddDesignSpecificOutputColumn(output, "IncorrectSecondaryNumber", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "InsufficientIncorrectData", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "InvalidCityStateZip", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "LookupStatus", 255);
            AddDesignSpecificOutputColumn(output, "MainPostOfficeOutputCity", 255);
            AddDesignSpecificOutputColumn(output, "MainPostOfficeOutputState", 255);
            AddDesignSpecificOutputColumn(output, "MatchedPrimaryNumber", 255);
            AddDesignSpecificOutputColumn(output, "MatchedSecondaryNumber", 255);
            AddDesignSpecificOutputColumn(output, "MilitaryMatch", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "MissingSecondaryNumber", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "MultipleResponseCanBeBrokenUsingTheLowestZip4", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "MultipleResponseDueToMagnetStreetSyndrome", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "NoMatchDueToEws", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "NonPoBoxDualAddress", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "NoZip4Assigned", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "PoBoxDualAddress", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "PrimaryName", 255);
            AddDesignSpecificOutputColumn(output, "PrimaryNumber", 255);
            AddDesignSpecificOutputColumn(output, "ResponseCode", 255);
            AddDesignSpecificOutputColumn(output, "RuralRouteNumber", 255);
            AddDesignSpecificOutputColumn(output, "SecondaryNumber", 255);
            AddDesignSpecificOutputColumn(output, "SecondaryNumberUnit", 255);
            AddDesignSpecificOutputColumn(output, "SecondPostDirection", 255);
            AddDesignSpecificOutputColumn(output, "SecondPreDirection", 255);
            AddDesignSpecificOutputColumn(output, "SecondSuffix", 255);
            AddDesignSpecificOutputColumn(output, "SmallTownDefault", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "StandardizedOutputCityStateZip", 255);
            AddDesignSpecificOutputColumn(output, "StandardizedPrUrbanizationName", 255);
            AddDesignSpecificOutputColumn(output, "StreetNameChanged", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "UniqueZipCodeDefault", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "UniqueZipCodeMatch", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "UnofficialPostOfficeName", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "UnverifiableCityState", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "ZipCode4", 255);
            AddDesignSpecificOutputColumn(output, "ZipCodeAssignedWithMultipleResponse", 255);
            AddDesignSpecificOutputColumn(output, "ZipCodeCorrected", 0, DataType.DT_BOOL);
            AddDesignSpecificOutputColumn(output, "ZipMoveMatch", 0, DataType.DT_BOOL);
        }

        /// <summary>
        /// These names double as the keys GetMultipleAddressMetaCols and
        /// DesignSpecificOutputColumnSetter match on, because that output is mapped by column name
        /// alone.
        /// </summary>
        private static void AddMultipleAddressColumns(IDTSOutput100 output)
        {
            AddDesignSpecificOutputColumn(output, "ActionCode", 255);
            AddDesignSpecificOutputColumn(output, "AddOnHigh", 255);
            AddDesignSpecificOutputColumn(output, "AddOnLow", 255);
            AddDesignSpecificOutputColumn(output, "BaseAlternateCode", 255);
            AddDesignSpecificOutputColumn(output, "CarrierRoute", 255);
            AddDesignSpecificOutputColumn(output, "CongressionalDistrict", 255);
            AddDesignSpecificOutputColumn(output, "CopyrightDetailCode", 255);
            AddDesignSpecificOutputColumn(output, "CountyNumber", 255);
            AddDesignSpecificOutputColumn(output, "FinanceCode", 255);
            AddDesignSpecificOutputColumn(output, "FirmOrBuildingName", 255);
            AddDesignSpecificOutputColumn(output, "LACSConvertedStatus", 255);
            AddDesignSpecificOutputColumn(output, "LastLine", 255);
            AddDesignSpecificOutputColumn(output, "PostDirection", 255);
            AddDesignSpecificOutputColumn(output, "PreDirection", 255);
            AddDesignSpecificOutputColumn(output, "PrimaryEvenOddCode", 255);
            AddDesignSpecificOutputColumn(output, "PrimaryHighRange", 255);
            AddDesignSpecificOutputColumn(output, "PrimaryLowRange", 255);
            AddDesignSpecificOutputColumn(output, "RecordType", 255);
            AddDesignSpecificOutputColumn(output, "SecondaryEvenOddCode", 255);
            AddDesignSpecificOutputColumn(output, "SecondaryHighRange", 255);
            AddDesignSpecificOutputColumn(output, "SecondaryLowRange", 255);
            AddDesignSpecificOutputColumn(output, "SecondaryUnit", 255);
            AddDesignSpecificOutputColumn(output, "StreetName", 255);
            AddDesignSpecificOutputColumn(output, "Suffix", 255);
            AddDesignSpecificOutputColumn(output, "UpdateKeyNumber", 255);
            AddDesignSpecificOutputColumn(output, "Urbanization", 255);
            AddDesignSpecificOutputColumn(output, "ZipCode", 255);
        }

        /// <summary>
        /// Each source-column property starts empty and later holds a '#'-prefixed lineage ID.
        /// ContainsID marks the value as carrying a lineage ID. The behavior property defaults to
        /// redirecting unverified rows and carries the enum's type name.
        /// </summary>
        private void AddDesignTimeProperties()
        {
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Address1 Source Column", "The source of data for the address1 line", string.Empty, string.Empty, true).ContainsID = true;
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Address2 Source Column", "The source of data for the address2 line", string.Empty, string.Empty, true).ContainsID = true;
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "City Source Column", "The source of data for the city", string.Empty, string.Empty, true).ContainsID = true;
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "State Source Column", "The source of data for the state", string.Empty, string.Empty, true).ContainsID = true;
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Zip Source Column", "The source of data for the zip code", string.Empty, string.Empty, true).ContainsID = true;
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Firm Name Source Column", "The source of data for the firm name", string.Empty, string.Empty, true).ContainsID = true;

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Unverifiable Address Behavior", string.Empty, UnverifiedAddressBehavior.RedirectUnverifiedToUnverifiedOutput, typeof(UnverifiedAddressBehavior).AssemblyQualifiedName, false);

        }

        #endregion

        #region Helper Methods

        /// <summary>
        /// A negative index stands for an unmapped column, and a null cell for a SQL NULL; both
        /// give an empty string. Otherwise the cell's ToString() is returned. For example, index -1
        /// yields an empty string without touching the buffer.
        /// </summary>
        private static string GetStringData(PipelineBuffer buffer, int bufferIdx)
        {
            return bufferIdx >= 0 ? buffer[bufferIdx] == null ? string.Empty : buffer[bufferIdx].ToString() : string.Empty;
        }

        /// <summary>
        /// Writes one field through the given index map. An index of -1 means the column is
        /// unmapped and the value is dropped, null becomes SetNull, and any other value is assigned
        /// as is. A missing key or a value the column rejects is rethrown with the column name and
        /// value, which ProcessBuffer then handles as a row error.
        /// </summary>
        private static void SetBufferData(PipelineBuffer buffer, string fieldName, object value, Dictionary<string, int> outputIndexes)
        {
            try
            {
                int bufferIdx = outputIndexes[fieldName];
                if (bufferIdx < 0)
                {
                    return;
                }

                if (value == null)
                {
                    buffer.SetNull(bufferIdx);
                }
                else
                {
                    buffer[bufferIdx] = value;
                }

            }
            catch (Exception Ex)
            {
                throw new Exception(
                    string.Format(CultureInfo.InvariantCulture,
                        "Could not set buffer data for column '{0}' using value '{1}'. The error was '{2}'",
                        fieldName, value, Ex.Message));
            }
        }

        #region Set Outputs

        /// <summary>
        /// Resolves one candidate field to its index in the multiple-address output's own buffer,
        /// since that output is asynchronous. The list's keys equal the column names, so a renamed
        /// or deleted column maps to -1 and is skipped when writing. Add throws if the same field
        /// is resolved twice.
        /// </summary>
        private void DesignSpecificOutputColumnSetter(string addressColumnPropertyValue, List<OutputColumn> outList)
        {
            var query =
                from o in outList
                where o.AddressColumnName == addressColumnPropertyValue
                select o;

            var firstQuery = query.FirstOrDefault();

            if (firstQuery == null)
            {
                _multipleAddressOutputColumnIndexes.Add(addressColumnPropertyValue, -1);
                return;
            }

            IDTSOutputColumn100 addressOutputCol =
                ComponentMetaData.OutputCollection[3].OutputColumnCollection[firstQuery.OutputColumnName];

            _multipleAddressOutputColumnIndexes.Add(firstQuery.AddressColumnName,
                BufferManager.FindColumnByLineageID(ComponentMetaData.OutputCollection[3].Buffer, addressOutputCol.LineageID));
        }

        /// <summary>
        /// Resolves one verified-result field to an index in the input buffer shared by the
        /// synchronous outputs. The first entry with a matching key wins, and input columns are
        /// listed first. So if an input column and a new output column both claim 'City', the input
        /// column is overwritten in place. No match stores -1.
        /// </summary>
        private void DesignSpecificInputColumnSetter(string addressColumnPropertyValue, List<OutputColumn> outList)
        {
            var query =
                from o in outList
                where o.AddressColumnName == addressColumnPropertyValue
                select o;

            var firstQuery = query.FirstOrDefault();

            if (firstQuery == null)
            {
                _outputColumnIndexes.Add(addressColumnPropertyValue, -1);
                return;
            }

            if (firstQuery.Behavior == ColumnBehavior.AddNewColumn)
            {
                IDTSOutputColumn100 addressInputCol =
                    ComponentMetaData.OutputCollection[0].OutputColumnCollection[firstQuery.OutputColumnName];

                _outputColumnIndexes.Add(firstQuery.AddressColumnName,
                   BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer,
                       addressInputCol.LineageID));
            }
            else
            {
                try
                {
                    // For ReplaceColumn, the entry's name is an input column name. A failed lookup
                    // becomes a message naming both the column and the field.
                    IDTSInputColumn100 addressInputCol = ComponentMetaData.InputCollection[0].InputColumnCollection[firstQuery.OutputColumnName];
                    _outputColumnIndexes.Add(firstQuery.AddressColumnName, BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, addressInputCol.LineageID));
                }
                catch (Exception Ex)
                {
                    throw new Exception(
                        string.Format(CultureInfo.InvariantCulture,
                            "Could not find the column '{0}' that is mapped to the '{1}' address data column. Please open the Address Parse UI, click the Parsed output tab and verify the '{1}' address data column is mapped correctly",
                            firstQuery.OutputColumnName, addressColumnPropertyValue));
                }
            }

            if (DebugMode)
            {
                bool fireAgain = false;
                ComponentMetaData.FireInformation(0, ComponentMetaData.Name + " - PreExecute",
                    string.Format(CultureInfo.InvariantCulture, "Output buffer index for {0} is {1}",
                        firstQuery.AddressColumnName, _outputColumnIndexes[firstQuery.AddressColumnName]), "", 0, ref fireAgain);
            }
        }

        /// <summary>
        /// Turns a source-column property into a buffer index stored under bufferIdxName. The value
        /// is a lineage ID with a '#' prefix, so '#57' becomes 57, and that ID must belong to a
        /// selected input column. An unset property stores -1. Any failure, the not-found case
        /// included, is rethrown with the property name.
        /// </summary>
        private void GetDesignTimeInputColumnIndex(string bufferIdxName, string propertyName)
        {
            try
            {
                IDTSCustomProperty100 columnNameProp = ComponentMetaData.CustomPropertyCollection[propertyName];
                if (MetadataHelpers.DoesPropertyHaveValue(columnNameProp))
                {
                    int columnId;
                    // If the text does not parse as an integer, nothing is added for this name.
                    if (int.TryParse(columnNameProp.Value.ToString().Replace("#", ""), out columnId))
                    {
                        IDTSInputColumn100 col = MetadataHelpers.GetInputColumnByLineageId(ComponentMetaData.InputCollection[0].InputColumnCollection, columnId);
                        if (col == null)
                        {
                            throw new Exception(string.Format(CultureInfo.InvariantCulture, "Could not find column {0} from the source columns with lineage id '{1}", propertyName, columnId));
                        }
                        _inputIndexes.Add(bufferIdxName, BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, col.LineageID));

                    }
                }
                else
                {
                    _inputIndexes.Add(bufferIdxName, -1);
                }

                if (DebugMode)
                {
                    bool fireAgain = false;
                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name + " - PreExecute",
                        string.Format(CultureInfo.InvariantCulture, "Input buffer index for {0} is {1}", bufferIdxName,
                            _inputIndexes[bufferIdxName]), "", 0, ref fireAgain);
                }
            }
            catch (Exception Ex)
            {

                throw new Exception(string.Format(CultureInfo.InvariantCulture, "Could not find column {0} from the source columns. Error was {1}.", propertyName, Ex.Message));
            }
        }

        /// <summary>
        /// Every column of output 3 becomes an AddNewColumn entry keyed by its own name. No
        /// AddressDataColumn property is consulted.
        /// </summary>
        private List<OutputColumn> GetMultipleAddressMetaCols()
        {
            List<OutputColumn> outList = new List<OutputColumn>();

            foreach (IDTSOutputColumn100 outCol in ComponentMetaData.OutputCollection[3].OutputColumnCollection)
            {
                OutputColumn ol = new OutputColumn(outCol.Name, ColumnBehavior.AddNewColumn, outCol.Name, outCol.Length, outCol.CodePage, outCol.DataType, outCol.ID);
                outList.Add(ol);
            }

            return outList;
        }

        /// <summary>
        /// Collects mappings from input columns tagged with AddressDataColumn (ReplaceColumn,
        /// written in place) and from verified-output columns tagged the same way (AddNewColumn).
        /// Untagged columns are ignored. Listing input columns first sets the precedence
        /// DesignSpecificInputColumnSetter applies.
        /// </summary>
        private List<OutputColumn> GetVerifiedAddressMetaCols()
        {
            List<OutputColumn> outList = new List<OutputColumn>();
            foreach (IDTSInputColumn100 inputCol in ComponentMetaData.InputCollection[0].InputColumnCollection)
            {
                IDTSCustomProperty100 addressColProp = MetadataHelpers.GetCustomPropertyInCollection(inputCol.CustomPropertyCollection, "AddressDataColumn");
                if (MetadataHelpers.DoesPropertyHaveValue(addressColProp))
                {
                    OutputColumn ol = new OutputColumn(addressColProp.Value.ToString(), ColumnBehavior.ReplaceColumn, inputCol.Name, inputCol.Length, inputCol.CodePage, inputCol.DataType, inputCol.ID);
                    outList.Add(ol);
                }
            }

            foreach (IDTSOutputColumn100 outputCol in ComponentMetaData.OutputCollection[0].OutputColumnCollection)
            {
                IDTSCustomProperty100 addressColProp = MetadataHelpers.GetCustomPropertyInCollection(outputCol.CustomPropertyCollection, "AddressDataColumn");
                if (MetadataHelpers.DoesPropertyHaveValue(addressColProp))
                {
                    OutputColumn ol = new OutputColumn(outputCol.CustomPropertyCollection["AddressDataColumn"].Value.ToString(), ColumnBehavior.AddNewColumn, outputCol.Name, outputCol.Length, outputCol.CodePage, outputCol.DataType, outputCol.ID);
                    outList.Add(ol);
                }
            }

            return outList;
        }

        /// <summary>
        /// These keys must match the ones ProcessBuffer reads from _inputIndexes. A key that is
        /// absent there makes the row lookup throw.
        /// </summary>
        private void GetInputColumnIndexes()
        {
            _inputIndexes = new Dictionary<string, int>();
            GetDesignTimeInputColumnIndex("FirmName", "Firm Name Source Column");
            GetDesignTimeInputColumnIndex("Address1", "Address1 Source Column");
            GetDesignTimeInputColumnIndex("Address2", "Address2 Source Column");
            GetDesignTimeInputColumnIndex("City", "City Source Column");
            GetDesignTimeInputColumnIndex("State", "State Source Column");
            GetDesignTimeInputColumnIndex("ZipCode", "Zip Source Column");
        }

        /// <summary>
        /// Each call adds one key, so a repeated name would make Dictionary.Add throw. The names
        /// must match those passed to SetMultipleBufferData.
        /// </summary>
        private void GetMultipleOutputColumInformation()
        {
            _multipleAddressOutputColumnIndexes = new Dictionary<string, int>();

            List<OutputColumn> outList = GetMultipleAddressMetaCols();

            DesignSpecificOutputColumnSetter("ActionCode", outList);
            DesignSpecificOutputColumnSetter("AddOnHigh", outList);
            DesignSpecificOutputColumnSetter("AddOnLow", outList);
            DesignSpecificOutputColumnSetter("BaseAlternateCode", outList);
            DesignSpecificOutputColumnSetter("CarrierRoute", outList);
            DesignSpecificOutputColumnSetter("CongressionalDistrict", outList);
            DesignSpecificOutputColumnSetter("CopyrightDetailCode", outList);
            DesignSpecificOutputColumnSetter("CountyNumber", outList);
            DesignSpecificOutputColumnSetter("FirmOrBuildingName", outList);
            DesignSpecificOutputColumnSetter("FinanceCode", outList);
            DesignSpecificOutputColumnSetter("LACSConvertedStatus", outList);
            DesignSpecificOutputColumnSetter("LastLine", outList);
            DesignSpecificOutputColumnSetter("PreDirection", outList);
            DesignSpecificOutputColumnSetter("PostDirection", outList);
            DesignSpecificOutputColumnSetter("PrimaryEvenOddCode", outList);
            DesignSpecificOutputColumnSetter("PrimaryHighRange", outList);
            DesignSpecificOutputColumnSetter("PrimaryLowRange", outList);
            DesignSpecificOutputColumnSetter("RecordType", outList);
            DesignSpecificOutputColumnSetter("SecondaryEvenOddCode", outList);
            DesignSpecificOutputColumnSetter("SecondaryHighRange", outList);
            DesignSpecificOutputColumnSetter("SecondaryLowRange", outList);
            DesignSpecificOutputColumnSetter("SecondaryUnit", outList);
            DesignSpecificOutputColumnSetter("StreetName", outList);
            DesignSpecificOutputColumnSetter("Suffix", outList);
            DesignSpecificOutputColumnSetter("UpdateKeyNumber", outList);
            DesignSpecificOutputColumnSetter("Urbanization", outList);
            DesignSpecificOutputColumnSetter("ZipCode", outList);
        }

        /// <summary>
        /// The names must match those written by SetBufferData(buffer, result). A name absent here
        /// makes that write throw for every verified row.
        /// </summary>
        private void GetOutputColumnIndexes()
        {
            _outputColumnIndexes = new Dictionary<string, int>();
            List<OutputColumn> outList = GetVerifiedAddressMetaCols();

            DesignSpecificInputColumnSetter("AddressLine1", outList);
            DesignSpecificInputColumnSetter("AddressLine2", outList);
            DesignSpecificInputColumnSetter("City", outList);
            DesignSpecificInputColumnSetter("State", outList);
            DesignSpecificInputColumnSetter("ZipCode", outList);
            DesignSpecificInputColumnSetter("ResponseCode", outList);
            DesignSpecificInputColumnSetter("AbbreviatedCity", outList);
            DesignSpecificInputColumnSetter("AddressComponentChanged", outList);
            DesignSpecificInputColumnSetter("AddressKey", outList);
            DesignSpecificInputColumnSetter("AddressNotFound", outList);
            DesignSpecificInputColumnSetter("AddressStandardized", outList);
            DesignSpecificInputColumnSetter("AllOrPartFirmLineUsedForAddressLine", outList);
            DesignSpecificInputColumnSetter("BetterAddressExists", outList);
            DesignSpecificInputColumnSetter("CarrierRoute", outList);
            DesignSpecificInputColumnSetter("CarrierRouteRateSortIndicator", outList);
            DesignSpecificInputColumnSetter("CityStateCorrected", outList);
            DesignSpecificInputColumnSetter("CountyCode", outList);
            DesignSpecificInputColumnSetter("DeliveryPoint", outList);
            DesignSpecificInputColumnSetter("FirmName", outList);
            DesignSpecificInputColumnSetter("FirstPostDirection", outList);
            DesignSpecificInputColumnSetter("FirstPreDirection", outList);
            DesignSpecificInputColumnSetter("FirstSuffix", outList);
            DesignSpecificInputColumnSetter("IncorrectSecondaryNumber", outList);
            DesignSpecificInputColumnSetter("InsufficientIncorrectData", outList);
            DesignSpecificInputColumnSetter("InvalidCityStateZip", outList);
            DesignSpecificInputColumnSetter("LookupStatus", outList);
            DesignSpecificInputColumnSetter("MainPostOfficeOutputCity", outList);
            DesignSpecificInputColumnSetter("MainPostOfficeOutputState", outList);
            DesignSpecificInputColumnSetter("MatchedPrimaryNumber", outList);
            DesignSpecificInputColumnSetter("MatchedSecondaryNumber", outList);
            DesignSpecificInputColumnSetter("MilitaryMatch", outList);
            DesignSpecificInputColumnSetter("MissingSecondaryNumber", outList);
            DesignSpecificInputColumnSetter("MultipleResponseCanBeBrokenUsingTheLowestZip4", outList);
            DesignSpecificInputColumnSetter("MultipleResponseDueToMagnetStreetSyndrome", outList);
            DesignSpecificInputColumnSetter("NoMatchDueToEws", outList);
            DesignSpecificInputColumnSetter("NonPoBoxDualAddress", outList);
            DesignSpecificInputColumnSetter("NoZip4Assigned", outList);
            DesignSpecificInputColumnSetter("PoBoxDualAddress", outList);
            DesignSpecificInputColumnSetter("PrimaryName", outList);
            DesignSpecificInputColumnSetter("PrimaryNumber", outList);
            DesignSpecificInputColumnSetter("RuralRouteNumber", outList);
            DesignSpecificInputColumnSetter("SecondaryNumber", outList);
            DesignSpecificInputColumnSetter("SecondaryNumberUnit", outList);
            DesignSpecificInputColumnSetter("SecondPostDirection", outList);
            DesignSpecificInputColumnSetter("SecondPreDirection", outList);
            DesignSpecificInputColumnSetter("SecondSuffix", outList);
            DesignSpecificInputColumnSetter("SmallTownDefault", outList);
            DesignSpecificInputColumnSetter("StandardizedOutputCityStateZip", outList);
            DesignSpecificInputColumnSetter("StandardizedPrUrbanizationName", outList);
            DesignSpecificInputColumnSetter("StreetNameChanged", outList);
            DesignSpecificInputColumnSetter("UniqueZipCodeDefault", outList);
            DesignSpecificInputColumnSetter("UniqueZipCodeMatch", outList);
            DesignSpecificInputColumnSetter("UnofficialPostOfficeName", outList);
            DesignSpecificInputColumnSetter("UnverifiableCityState", outList);
            DesignSpecificInputColumnSetter("ZipCode4", outList);
            DesignSpecificInputColumnSetter("ZipCodeAssignedWithMultipleResponse", outList);
            DesignSpecificInputColumnSetter("ZipCodeCorrected", outList);
            DesignSpecificInputColumnSetter("ZipMoveMatch", outList);

        }

        /// <summary>
        /// Builds one message from the firm, address lines, city, state and zip plus the footer
        /// text, then applies the configured behavior. FailComponent fires two errors and throws.
        /// Redirect writes the reason into WhyInvalid and sends the row to the unverified output.
        /// Ignore only logs, and only in debug mode. A null footer leaves the response part empty.
        /// </summary>
        private void AddFailedRecord(PipelineBuffer buffer, VerficationResult result)
        {
            string errorMessage = string.Format(CultureInfo.InvariantCulture, "Could not verify address: {0} {1} {2} {3}, {4} {5}. Verification failure response: {6}", result.FirmName, result.Address, result.Address2, result.City, result.State, result.ZipCode, result.VerificationFooter?.ToErrorMessage());

            switch (_unverifiedAddressBehavior)
            {
                case UnverifiedAddressBehavior.FailComponent:
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(UnspecifiedErrorCode, out cancel, errorMessage);
                    ErrorSupport.FireErrorWithArgs(UnspecifiedErrorCode, out cancel,
                        ComponentMetaData.IdentificationString);
                    // Thrown as PipelineComponentHResultException so ProcessBuffer rethrows it
                    // instead of applying the input's error disposition.
                    throw new PipelineComponentHResultException(errorMessage, UnspecifiedErrorCode);
                case UnverifiedAddressBehavior.RedirectUnverifiedToUnverifiedOutput:
                    if (_whyInvalidIndex > -1)
                    {
                        // A missing footer writes an empty string rather than NULL.
                        buffer[_whyInvalidIndex] = result.VerificationFooter?.ToErrorMessage() ?? string.Empty;
                    }

                    buffer.DirectRow(_outputTwoId);
                    break;
                case UnverifiedAddressBehavior.IgnoreFailure:
                    if (DebugMode)
                    {
                        bool fireAgain = false;
                        ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "An invalid address was ignored:" + errorMessage, "", 0, ref fireAgain);
                    }
                    break;
            }
        }

        /// <summary>
        /// Appends one row to the multiple-address buffer for each candidate record. Each field is
        /// written through _multipleAddressOutputColumnIndexes, so unmapped columns are skipped.
        /// Returns without writing when the result has no records or PrimeOutput never provided the
        /// buffer.
        /// </summary>
        private void AddMultipleAddressInfo(VerficationResult result)
        {
            if (result?.AddressRecords == null || _multipleAddressBuffer == null)
                return;

            foreach (AddressRecord multipleAddress in result.AddressRecords)
            {
                // AddRow positions the buffer on the new row, so the writes that follow fill that
                // row.
                _multipleAddressBuffer.AddRow();
                SetMultipleBufferData(_multipleAddressBuffer, "ActionCode", multipleAddress.ActionCode);
                SetMultipleBufferData(_multipleAddressBuffer, "AddOnHigh", multipleAddress.AddOnHigh);
                SetMultipleBufferData(_multipleAddressBuffer, "AddOnLow", multipleAddress.AddOnLow);
                SetMultipleBufferData(_multipleAddressBuffer, "BaseAlternateCode", multipleAddress.BaseAlternateCode);
                SetMultipleBufferData(_multipleAddressBuffer, "CarrierRoute", multipleAddress.CarrierRoute);
                SetMultipleBufferData(_multipleAddressBuffer, "CongressionalDistrict", multipleAddress.CongressionalDistrict);
                SetMultipleBufferData(_multipleAddressBuffer, "CopyrightDetailCode", multipleAddress.CopyrightDetailCode);
                SetMultipleBufferData(_multipleAddressBuffer, "CountyNumber", multipleAddress.CountyNumber);
                SetMultipleBufferData(_multipleAddressBuffer, "FinanceCode", multipleAddress.FinanceCode);
                SetMultipleBufferData(_multipleAddressBuffer, "FirmOrBuildingName", multipleAddress.FirmOrBuildingName);
                SetMultipleBufferData(_multipleAddressBuffer, "LACSConvertedStatus", multipleAddress.LACSConvertedStatus);
                SetMultipleBufferData(_multipleAddressBuffer, "LastLine", multipleAddress.LastLine);
                SetMultipleBufferData(_multipleAddressBuffer, "PostDirection", multipleAddress.PostDirection);
                SetMultipleBufferData(_multipleAddressBuffer, "PreDirection", multipleAddress.PreDirection);
                SetMultipleBufferData(_multipleAddressBuffer, "PrimaryEvenOddCode", multipleAddress.PrimaryEvenOddCode);
                SetMultipleBufferData(_multipleAddressBuffer, "PrimaryHighRange", multipleAddress.PrimaryHighRange);
                SetMultipleBufferData(_multipleAddressBuffer, "PrimaryLowRange", multipleAddress.PrimaryLowRange);
                SetMultipleBufferData(_multipleAddressBuffer, "RecordType", multipleAddress.RecordType);
                SetMultipleBufferData(_multipleAddressBuffer, "SecondaryEvenOddCode", multipleAddress.SecondaryEvenOddCode);
                SetMultipleBufferData(_multipleAddressBuffer, "SecondaryHighRange", multipleAddress.SecondaryHighRange);
                SetMultipleBufferData(_multipleAddressBuffer, "SecondaryLowRange", multipleAddress.SecondaryLowRange);
                SetMultipleBufferData(_multipleAddressBuffer, "SecondaryUnit", multipleAddress.SecondaryUnit);
                SetMultipleBufferData(_multipleAddressBuffer, "StreetName", multipleAddress.StreetName);
                SetMultipleBufferData(_multipleAddressBuffer, "Suffix", multipleAddress.Suffix);
                SetMultipleBufferData(_multipleAddressBuffer, "UpdateKeyNumber", multipleAddress.UpdateKeyNumber);
                SetMultipleBufferData(_multipleAddressBuffer, "Urbanization", multipleAddress.Urbanization);
                SetMultipleBufferData(_multipleAddressBuffer, "ZipCode", multipleAddress.ZipCode);
            }
        }

        /// <summary>
        /// Copies every result and footer field into the verified columns. City and ResponseCode
        /// are written twice with the same values. VerificationFooter is read here without a null
        /// check, unlike in AddFailedRecord.
        /// </summary>
        private void SetBufferData(PipelineBuffer buffer, VerficationResult result)
        {
            SetBufferData(buffer, "AddressLine1", result.Address);
            SetBufferData(buffer, "AddressLine2", result.Address2);
            SetBufferData(buffer, "City", result.City);
            SetBufferData(buffer, "State", result.State);
            SetBufferData(buffer, "ZipCode", result.ZipCode);
            SetBufferData(buffer, "ResponseCode", result.ResponseCode);
            SetBufferData(buffer, "AbbreviatedCity", result.AbbreviatedCity);
            SetBufferData(buffer, "AddressComponentChanged", result.VerificationFooter.AddressComponentChanged);
            SetBufferData(buffer, "AddressKey", result.AddressKey);
            SetBufferData(buffer, "AddressNotFound", result.VerificationFooter.AddressNotFound);
            SetBufferData(buffer, "AddressStandardized", result.VerificationFooter.AddressStandardized);
            SetBufferData(buffer, "AllOrPartFirmLineUsedForAddressLine", result.VerificationFooter.AllOrPartFirmLineUsedForAddressLine);
            SetBufferData(buffer, "BetterAddressExists", result.VerificationFooter.BetterAddressExists);
            SetBufferData(buffer, "CarrierRoute", result.CarrierRoute);
            SetBufferData(buffer, "CarrierRouteRateSortIndicator", result.CarrierRouteRateSortIndicator);
            SetBufferData(buffer, "City", result.City);
            SetBufferData(buffer, "CityStateCorrected", result.VerificationFooter.CityStateCorrected);
            SetBufferData(buffer, "CountyCode", result.CountyCode);
            SetBufferData(buffer, "DeliveryPoint", result.DeliveryPoint);
            SetBufferData(buffer, "FirmName", result.FirmName);
            SetBufferData(buffer, "FirstPostDirection", result.FirstPostDirection);
            SetBufferData(buffer, "FirstPreDirection", result.FirstPreDirection);
            SetBufferData(buffer, "FirstSuffix", result.FirstSuffix);
            SetBufferData(buffer, "IncorrectSecondaryNumber", result.VerificationFooter.IncorrectSecondaryNumber);
            SetBufferData(buffer, "InsufficientIncorrectData", result.VerificationFooter.InsufficientIncorrectData);
            SetBufferData(buffer, "InvalidCityStateZip", result.VerificationFooter.InvalidCityStateZip);
            SetBufferData(buffer, "LookupStatus", result.LookupStatus);
            SetBufferData(buffer, "MainPostOfficeOutputCity", result.MainPostOfficeOutputCity);
            SetBufferData(buffer, "MainPostOfficeOutputState", result.MainPostOfficeOutputState);
            SetBufferData(buffer, "MatchedPrimaryNumber", result.MatchedPrimaryNumber);
            SetBufferData(buffer, "MatchedSecondaryNumber", result.MatchedSecondaryNumber);
            SetBufferData(buffer, "MilitaryMatch", result.VerificationFooter.MilitaryMatch);
            SetBufferData(buffer, "MissingSecondaryNumber", result.VerificationFooter.MissingSecondaryNumber);
            SetBufferData(buffer, "MultipleResponseCanBeBrokenUsingTheLowestZip4", result.VerificationFooter.MultipleResponseCanBeBrokenUsingTheLowestZip4);
            SetBufferData(buffer, "MultipleResponseDueToMagnetStreetSyndrome", result.VerificationFooter.MultipleResponseDueToMagnetStreetSyndrome);
            SetBufferData(buffer, "NoMatchDueToEws", result.VerificationFooter.NoMatchDueToEws);
            SetBufferData(buffer, "NonPoBoxDualAddress", result.VerificationFooter.NonPoBoxDualAddress);
            SetBufferData(buffer, "NoZip4Assigned", result.VerificationFooter.NoZip4Assigned);
            SetBufferData(buffer, "PoBoxDualAddress", result.VerificationFooter.PoBoxDualAddress);
            SetBufferData(buffer, "PrimaryName", result.PrimaryName);
            SetBufferData(buffer, "PrimaryNumber", result.PrimaryNumber);
            SetBufferData(buffer, "ResponseCode", result.ResponseCode);
            SetBufferData(buffer, "RuralRouteNumber", result.RuralRouteNumber);
            SetBufferData(buffer, "SecondaryNumber", result.SecondaryNumber);
            SetBufferData(buffer, "SecondaryNumberUnit", result.SecondaryNumberUnit);
            SetBufferData(buffer, "SecondPostDirection", result.SecondPostDirection);
            SetBufferData(buffer, "SecondPreDirection", result.SecondPreDirection);
            SetBufferData(buffer, "SecondSuffix", result.SecondSuffix);
            SetBufferData(buffer, "SmallTownDefault", result.VerificationFooter.SmallTownDefault);
            SetBufferData(buffer, "StandardizedOutputCityStateZip", result.StandardizedOutputCityStateZip);
            SetBufferData(buffer, "StandardizedPrUrbanizationName", result.StandardizedPrUrbanizationName);
            SetBufferData(buffer, "StreetNameChanged", result.VerificationFooter.StreetNameChanged);
            SetBufferData(buffer, "UniqueZipCodeDefault", result.VerificationFooter.UniqueZipCodeDefault);
            SetBufferData(buffer, "UniqueZipCodeMatch", result.VerificationFooter.UniqueZipCodeMatch);
            SetBufferData(buffer, "UnofficialPostOfficeName", result.VerificationFooter.UnofficialPostOfficeName);
            SetBufferData(buffer, "UnverifiableCityState", result.VerificationFooter.UnverifiableCityState);
            SetBufferData(buffer, "ZipCode4", result.ZipCode4);
            SetBufferData(buffer, "ZipCodeAssignedWithMultipleResponse", result.VerificationFooter.ZipCodeAssignedWithMultipleResponse);
            SetBufferData(buffer, "ZipCodeCorrected", result.VerificationFooter.ZipCodeCorrected);
            SetBufferData(buffer, "ZipMoveMatch", result.VerificationFooter.ZipMoveMatch);
            // DirectRow comes last, after all fields are set, and sends the row to the verified
            // output rather than its exclusion-group partner.
            buffer.DirectRow(_outputId);
        }

        /// <summary>
        /// Routes verified-output writes through _outputColumnIndexes, which index the shared input
        /// buffer.
        /// </summary>
        private void SetBufferData(PipelineBuffer buffer, string fieldName, object value)
        {
            SetBufferData(buffer, fieldName, value, _outputColumnIndexes);
        }

        /// <summary>
        /// Routes candidate writes through _multipleAddressOutputColumnIndexes, which index the
        /// asynchronous output's own buffer.
        /// </summary>
        private void SetMultipleBufferData(PipelineBuffer buffer, string fieldName, object value)
        {
            SetBufferData(buffer, fieldName, value, _multipleAddressOutputColumnIndexes);
        }

        #endregion

        #region Registry and Component Metadata

        /// <summary>
        /// Fires one error when the value is missing or empty and a different one when it names a
        /// directory that does not exist. The ?. covers GetValue returning null when the key itself
        /// is absent.
        /// </summary>
        private bool DoesRegistryExist(string regValue)
        {
            string path = Registry.GetValue(StrUspsRegistryKey, regValue, string.Empty)?.ToString();

            bool cancel;
            if (string.IsNullOrEmpty(path))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "Missing registry entry for {0}. The {0} key is supposed to be located at HKEY_LOCAL_MACHINE\\Software\\GarbeNix\\Task Factory", regValue), "", 0, out cancel);
                return false;
            }

            if (!Directory.Exists(path))
            {
                ComponentMetaData.FireError(0, ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "The directory '{0}' is not found. This setting is stored in the {1} string value in the registry at HKEY_LOCAL_MACHINE\\Software\\GarbeNix\\Task Factory", path, regValue), "", 0, out cancel);
                return false;
            }

            return true;
        }

        /// <summary>
        /// An unset, unparseable or non-positive value leaves lineageId at 0 or below and counts as
        /// present, which lets optional mappings like Address2 pass. Otherwise the ID must still
        /// belong to a selected input column; for example, '#12' passes only if column 12 is
        /// present.
        /// </summary>
        private bool DoesColumnExist(string propertyNameOfColumn)
        {
            int lineageId;
            int.TryParse(MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, propertyNameOfColumn, "").Replace("#", ""), out lineageId);

            if (lineageId <= 0)
            {
                return true;
            }

            return MetadataHelpers.GetInputColumnByLineageId(ComponentMetaData.InputCollection[0].InputColumnCollection, lineageId) != null;
        }

        #endregion

        #endregion
    }
}
