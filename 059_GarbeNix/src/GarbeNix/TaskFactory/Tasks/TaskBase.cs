/*
 * Supplies the shared base for custom SSIS tasks: the sealed Execute and Validate store the
 * connections, variable dispenser, events and log in properties, then call the subclass's
 * ExecuteTask or ValidateTask. Helpers built on those cached properties read and write SSIS
 * variables under the dispenser's locks, expand {{Namespace::Name}} tokens in messages, check and
 * resolve file connection managers, and fire events. Because the helpers depend on the cached
 * properties, they work only after Execute or Validate has run. Saving to and loading from package
 * XML goes through PropertyPersister.
 */
using System;
using System.Text.RegularExpressions;
using System.Xml;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Tasks
{
    public abstract class TaskBase : Task, IDTSComponentPersist
    {
        internal abstract DTSExecResult ValidateTask(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log);

        internal abstract DTSExecResult ExecuteTask(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log, object transaction);

        /// <summary>
        /// Starts true and is overwritten by every FireInformation call with the host's fire-again
        /// answer. A call that does not fire, such as one made while DebugMode is off, sets it to
        /// false, and later calls then stay silent.
        /// </summary>
        private bool FireInformationAgain { get; set; } = true;

        public virtual bool DebugMode { get; set; }

        protected VariableDispenser TaskVariables { get; set; }

        protected Connections TaskConnections { get; set; }

        protected IDTSComponentEvents TaskEvents { get; set; }

        protected IDTSLogging TaskLog { get; set; }

        /// <summary>
        /// Sealed so that subclasses cannot skip the caching step; each entry point runs
        /// CacheTaskProperties first so the helpers see this call's connections, variables and
        /// events.
        /// </summary>
        public sealed override DTSExecResult Execute(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log, object transaction)
        {
            CacheTaskProperties(connections, variableDispenser, componentEvents, log);
            return ExecuteTask(connections, variableDispenser, componentEvents, log, transaction);
        }

        public sealed override DTSExecResult Validate(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log)
        {
            CacheTaskProperties(connections, variableDispenser, componentEvents, log);
            return ValidateTask(connections, variableDispenser, componentEvents, log);
        }

        /// <summary>
        /// Gets the value of a SSIS variable.
        /// </summary>
        /// <typeparam name="T">Type of variable.</typeparam>
        /// <param name="variableName">The variable name.</param>
        /// <returns>(T) of type T with the value of SSIS variable.</returns>
        public T GetVariable<T>(string variableName)
        {
            // Locks only the named variable for reading, converts its value with
            // Convert.ChangeType (for example the string "42" to the int 42), then unlocks. A
            // variable the dispenser lacks, or a lock that yields no collection, throws with a
            // distinct message.
            if (this.TaskVariables.Contains(variableName))
            {
                Variables variables = null;
                this.TaskVariables.LockOneForRead(variableName, ref variables);

                if (variables != null)
                {
                    T value = (T)Convert.ChangeType(variables[variableName].Value, typeof(T));

                    variables.Unlock();

                    return value;
                }

                throw new Exception(string.Format("Could not retrieve the value for variable '{0}'", variableName));
            }

            throw new Exception(string.Format("Variable '{0}' does not exist", variableName));
        }

        /// <summary>
        /// Uses the same lookup and locking as the generic overload but returns the raw value
        /// without conversion; ReplaceVariablesInMessage relies on it.
        /// </summary>
        public object GetVariable(string variableName)
        {
            if (this.TaskVariables.Contains(variableName))
            {
                Variables variables = null;
                this.TaskVariables.LockOneForRead(variableName, ref variables);

                if (variables != null)
                {
                    object value = variables[variableName].Value;

                    variables.Unlock();

                    return value;
                }

                throw new Exception(string.Format("Could not retrieve the value for variable '{0}'", variableName));
            }

            throw new Exception(string.Format("Variable '{0}' does not exist", variableName));
        }

        /// <summary>
        /// Sets the value of a SSIS variable.
        /// </summary>
        /// <typeparam name="T">Type of variable value.</typeparam>
        /// <param name="variableName">Name of the variable.</param>
        /// <param name="value">Value of the variable.</param>
        /// <param name="convertType">if set to <c>true</c> [convert type].</param>
        /// <exception cref="System.Exception">
        /// Variable '{0}' does not exist
        /// or
        /// Could not set the value for variable '{0}'
        /// </exception>
        public void SetVariable<T>(string variableName, T value, bool convertType)
        {
            if (this.TaskVariables.Contains(variableName))
            {
                Variables variables = null;

                try
                {
                    // The write lock is released in the finally block whether the assignment
                    // succeeds or the conversion throws.
                    this.TaskVariables.LockOneForWrite(variableName, ref variables);

                    if (variables != null)
                    {
                        // With convertType, the value is converted to the variable's declared
                        // DataType, except that a UInt16 variable receives Convert.ToChar of the
                        // value; without convertType, the value is assigned as is.
                        if (convertType == true)
                        {
                            Variable var = variables[variableName];

                            if (var.DataType == TypeCode.UInt16)
                                var.Value = Convert.ToChar(value);
                            else
                                var.Value = Convert.ChangeType(value, var.DataType);
                        }
                        else
                        {
                            variables[variableName].Value = value;
                        }
                    }
                    else
                    {
                        throw new ArgumentException(string.Format("Could not set the value for variable '{0}'",
                            variableName), "value");
                    }
                }
                finally
                {
                    if (variables != null)
                    {
                        variables.Unlock();
                    }
                }
            }
            else
            {
                throw new Exception(string.Format("Variable '{0}' does not exist", variableName));
            }
        }


        public string ReplaceVariablesInMessage(string message)
        {
            // Matches {{Namespace::Name}} or {{Namespace::Name,format}}, where the namespace may
            // contain $ and the format is letters and digits only, such as {{User::Total,N2}}.
            Regex regex = new Regex(@"\{\{([\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,[a-zA-Z0-9]+)?\}\}");
            MatchCollection matches = regex.Matches(message);

            foreach (Match match in matches)
            {
                string variableName = match.Groups[1].Value;
                string value = GetVariable(variableName).ToString();
                string formatter = match.Groups[2].Value.Replace(",", string.Empty);

                // Without a format, the token is replaced with the value's ToString text.
                // Regex.Replace swaps every occurrence of the token at once, so a token repeated
                // in the message is fully handled on its first match.
                if (formatter.Length == 0)
                {
                    // The $ is escaped because the token text is used as a regex pattern, where $
                    // would otherwise mean end of input.
                    message = Regex.Replace(message, match.Value.Replace("$", @"\$"), value);
                }
                else
                {
                    object val;
                    string format = "{0:" + formatter + "}";

                    // The value text is parsed first as a number, then as a date, so the format
                    // applies to a typed value: "1234.5" with N2 becomes "1,234.50" under an en-US
                    // culture.
                    if (double.TryParse(value, out double dVal))
                        val = dVal;
                    else if (DateTime.TryParse(value, out DateTime dtVal))
                        val = dtVal;
                    else
                        val = Convert.ToString(value);

                    // Any formatting failure, such as a format string invalid for the value's
                    // type, is rethrown as a FormatException naming the variable, value and
                    // format.
                    try
                    {
                        message = Regex.Replace(message, match.Value.Replace("$", @"\$"), string.Format(format, val));
                    }
                    catch (Exception)
                    {
                        throw new FormatException(string.Format("Could not format variable '{0}' with value '{1}' using formatter '{2}'", variableName, value, formatter));
                    }
                }
            }

            return message;
        }

        /// <summary>
        /// Returns, as a string, what the named FILE or FLATFILE connection manager yields from
        /// AcquireConnection; validation throws first when the name is empty, unknown or of another
        /// type.
        /// </summary>
        public string GetFileConnectionManager(string managerName)
        {
            if (ValidateFileConnectionManager(managerName))
            {
                return TaskConnections[managerName].AcquireConnection(null).ToString();
            }

            return null;
        }

        /// <summary>
        /// Accepts only managers whose CreationName is FILE or FLATFILE. It returns true or throws,
        /// with separate messages for an empty name, a missing manager and a wrong type.
        /// </summary>
        public bool ValidateFileConnectionManager(string managerName)
        {
            var validTypes = new[] { "FILE", "FLATFILE" };

            if (!string.IsNullOrEmpty(managerName))
            {
                ConnectionManager manager = TaskConnections[managerName];

                if (manager != null)
                {
                    bool isFileOrFlatFile = Array.Exists(validTypes, value => manager.CreationName == value);

                    if (isFileOrFlatFile)
                        return true;
                }
                else
                    throw new Exception(string.Format("Could not find connection manager {0}", managerName));

                throw new Exception(string.Format("The selected connection manager {0} is not of type {1}", managerName, string.Join(" or ", validTypes)));
            }

            throw new Exception("Local ManagerName is null or empty");
        }

        /// <summary>
        /// Performs the same check but, instead of throwing, reports each problem through
        /// FireInformation, which emits only in DebugMode, and returns false.
        /// </summary>
        public bool ValidateFileConnectionManager(string managerName, bool fireEvent)
        {
            var validTypes = new[] { "FILE", "FLATFILE" };

            if (!string.IsNullOrEmpty(managerName))
            {
                ConnectionManager manager = TaskConnections[managerName];

                if (manager != null)
                {
                    bool isFileOrFlatFile = Array.Exists(validTypes, value => manager.CreationName == value);

                    if (isFileOrFlatFile)
                        return true;
                }
                else
                    FireInformation(0, "ValidationConnectionIsFileType", string.Format("Could not find connection manager {0}", managerName));

                FireInformation(0, "ValidationConnectionIsFileType", string.Format("The selected connection manager {0} is not of type {1}", managerName, string.Join(" or ", validTypes)));
            }
            else
                FireInformation(0, "ValidationConnectionIsFileType", "Local ManagerName is null or empty");

            return false;
        }

        protected void FireError(int errorCode, string subcomponent, string description)
        {
            TaskEvents.FireError(errorCode, subcomponent, description, string.Empty, 0);
        }

        /// <summary>
        /// Information is emitted only when DebugMode is on and the previous call's fire-again
        /// answer allowed it.
        /// </summary>
        protected void FireInformation(int informationCode, string subComponent, string description)
        {
            bool fireInfoAgain = false;

            if (DebugMode && FireInformationAgain)
                TaskEvents.FireInformation(informationCode, subComponent, description, string.Empty, 0, ref fireInfoAgain);

            FireInformationAgain = fireInfoAgain;
        }

        internal void CacheTaskProperties(Connections connections, VariableDispenser variableDispenser,
            IDTSComponentEvents componentEvents, IDTSLogging log)
        {
            TaskConnections = connections;
            TaskVariables = variableDispenser;
            TaskEvents = componentEvents;
            TaskLog = log;
        }

        /// <summary>
        /// Loading and saving the task's settings to package XML are delegated to
        /// PropertyPersister, which receives the task instance itself.
        /// </summary>
        public virtual void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents)
        {
            PropertyPersister.LoadFromXML(this, node, infoEvents);
        }

        public virtual void SaveToXML(XmlDocument doc, IDTSInfoEvents infoEvents)
        {
            PropertyPersister.SaveToXML(this, doc);
        }
    }
}
