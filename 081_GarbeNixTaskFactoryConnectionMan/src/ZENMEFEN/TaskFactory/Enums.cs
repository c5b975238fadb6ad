/*
 * Declares two integer-coded enums: a set of data type codes and a policy for what to do when a
 * lookup cache holds more than one matching entry.
 */
namespace ZENMEFEN.TaskFactory
{
  namespace Enums
  {
    /// <summary>
    /// The explicit values are neither contiguous nor in declaration order, so compare or store
    /// members by their value, never by their position or as a dense range.
    /// </summary>
    public enum DataTypeEnum
    {
      DT_BOOL = 11,
      DT_BYTES = 128, // 0x00000080
      DT_CY = 6,
      DT_DATE = 7,
      DT_DBDATE = 133, // 0x00000085
      DT_DBTIME = 134, // 0x00000086
      DT_DBTIMESTAMP = 135, // 0x00000087
      DT_DBTIME2 = 145, // 0x00000091
      DT_DBTIMESTAMP2 = 304, // 0x00000130
      DT_DBTIMESTAMPOFFSET = 146, // 0x00000092
      DT_DECIMAL = 14,
      DT_FILETIME = 64, // 0x00000040
      DT_GUID = 72, // 0x00000048
      DT_I1 = 16,
      DT_I2 = 2,
      DT_I4 = 3,
      DT_I8 = 20,
      DT_IMAGE = 301, // 0x0000012D
      DT_NTEXT = 303, // 0x0000012F
      DT_NUMERIC = 131, // 0x00000083
      DT_R4 = 4,
      DT_R8 = 5,
      DT_STR = 129, // 0x00000081
      DT_TEXT = 302, // 0x0000012E
      DT_UI1 = 17,
      DT_UI2 = 18,
      DT_UI4 = 19,
      DT_UI8 = 21,
      DT_WSTR = 130, // 0x00000082
    }

    /// <summary>
    /// Use_First_Value is 0, so it is also the default of any unset field of this type.
    /// </summary>
    public enum LookupCacheMultipleMatchPolicy
    {
      Use_First_Value = 0,
      Use_Last_Value = 1,
      Report_Error = 2,
    }
  }
}
