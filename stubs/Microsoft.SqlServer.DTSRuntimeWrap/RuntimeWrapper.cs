// Stands in for the SSIS runtime COM interop assembly Microsoft.SqlServer.DTSRuntimeWrap
// (namespace Microsoft.SqlServer.Dts.Runtime.Wrapper): the data type codes and the "100" runtime
// interfaces that the callers use. The managed runtime stand-in (ManagedDTS) implements them in memory.
using System;
using System.Collections;

namespace Microsoft.SqlServer.Dts.Runtime.Wrapper
{
    /// <summary>Integration Services column data types (values as the product documents them).</summary>
    public enum DataType
    {
        DT_EMPTY = 0, DT_NULL = 1, DT_I2 = 2, DT_I4 = 3, DT_R4 = 4, DT_R8 = 5, DT_CY = 6, DT_DATE = 7,
        DT_BOOL = 11, DT_DECIMAL = 14, DT_I1 = 16, DT_UI1 = 17, DT_UI2 = 18, DT_UI4 = 19, DT_I8 = 20,
        DT_UI8 = 21, DT_FILETIME = 64, DT_GUID = 72, DT_BYTES = 128, DT_STR = 129, DT_WSTR = 130,
        DT_NUMERIC = 131, DT_DBDATE = 133, DT_DBTIME = 134, DT_DBTIMESTAMP = 135, DT_DBTIME2 = 145,
        DT_DBTIMESTAMPOFFSET = 146, DT_IMAGE = 301, DT_TEXT = 302, DT_NTEXT = 303, DT_DBTIMESTAMP2 = 304,
        // By-reference forms: the base type with the 0x4000 flag.
        DT_BYREF_I2 = 0x4000 | DT_I2, DT_BYREF_I4 = 0x4000 | DT_I4, DT_BYREF_R4 = 0x4000 | DT_R4, DT_BYREF_R8 = 0x4000 | DT_R8, DT_BYREF_CY = 0x4000 | DT_CY, DT_BYREF_DATE = 0x4000 | DT_DATE, DT_BYREF_BOOL = 0x4000 | DT_BOOL, DT_BYREF_DECIMAL = 0x4000 | DT_DECIMAL, DT_BYREF_I1 = 0x4000 | DT_I1, DT_BYREF_UI1 = 0x4000 | DT_UI1, DT_BYREF_UI2 = 0x4000 | DT_UI2, DT_BYREF_UI4 = 0x4000 | DT_UI4, DT_BYREF_I8 = 0x4000 | DT_I8, DT_BYREF_UI8 = 0x4000 | DT_UI8, DT_BYREF_FILETIME = 0x4000 | DT_FILETIME, DT_BYREF_GUID = 0x4000 | DT_GUID, DT_BYREF_NUMERIC = 0x4000 | DT_NUMERIC, DT_BYREF_DBDATE = 0x4000 | DT_DBDATE, DT_BYREF_DBTIME = 0x4000 | DT_DBTIME, DT_BYREF_DBTIMESTAMP = 0x4000 | DT_DBTIMESTAMP, DT_BYREF_DBTIME2 = 0x4000 | DT_DBTIME2, DT_BYREF_DBTIMESTAMPOFFSET = 0x4000 | DT_DBTIMESTAMPOFFSET, DT_BYREF_DBTIMESTAMP2 = 0x4000 | DT_DBTIMESTAMP2
    }

    public interface IDTSVariable100
    {
        string Name { get; }
        string Namespace { get; }
        string QualifiedName { get; }
        object Value { get; set; }
        TypeCode DataType { get; }
        bool ReadOnly { get; set; }
        string Description { get; set; }
        string Expression { get; set; }
        bool EvaluateAsExpression { get; set; }
    }

    public interface IDTSVariables100 : IEnumerable
    {
        int Count { get; }
        IDTSVariable100 this[object index] { get; }
        bool Locked { get; }
        void Unlock();
    }

    public interface IDTSVariableDispenser100
    {
        void LockForRead(string variable);
        void LockForWrite(string variable);
        void LockOneForRead(string variable, ref IDTSVariables100 variables);
        void LockOneForWrite(string variable, ref IDTSVariables100 variables);
        void GetVariables(out IDTSVariables100 variables);
        bool Contains(string variable);
        void Reset();
    }

    public interface IDTSConnectionManager100
    {
        string Name { get; set; }
        string Description { get; set; }
        string ID { get; }
        string ConnectionString { get; set; }
        string CreationName { get; }
        object InnerObject { get; }
        object AcquireConnection(object pTransaction);
        void ReleaseConnection(object pConnection);
    }

    /// <summary>Offered by database connection managers that can hand out a connection for reading schema.</summary>
    public interface IDTSConnectionManagerDatabaseParameters100
    {
        object GetConnectionForSchema();
    }

    /// <summary>The inner object of an ADO.NET connection manager.</summary>
    public interface ConnectionManagerAdoNet
    {
        object AcquireConnection(object pTransaction);
        void ReleaseConnection(object pConnection);
    }

    public interface IDTSPackage100
    {
        int PackageFormatVersion { get; }
    }

    public interface IDTSProject100 { }

    /// <summary>Tasks that want the project they run in implement this.</summary>
    public interface ITaskSupportProject100
    {
        void SetProject(IDTSProject100 project);
    }
}

namespace Microsoft.SqlServer.Dts.Runtime.Wrapper
{
    /// <summary>Where a data flow's components send their events.</summary>
    public interface IDTSComponentEvents100
    {
        void FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext, out bool pbCancel);
        void FireWarning(int warningCode, string subComponent, string description, string helpFile, int helpContext);
        void FireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool pbFireAgain);
        void FireProgress(string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool pbFireAgain);
        void FireCustomEvent(string eventName, string eventText, ref object[] arguments, string subComponent, ref bool pbFireAgain);
    }
}
