#region

using System;

#endregion

namespace Garvibex.SchemaEngine.Enumerations
{
  /// <summary>
  /// Default enumeration type ordering
  /// </summary>
  [Serializable]
  public static class ScriptGenerationTypeOrdering
  {
    /// <summary>
    /// Keys, used to sort enumeration values
    /// </summary>
    public static readonly int[] Keys = new int[]
                 {
                   0, // NONE
                   100, // CREATE (Tables)
                   200, // CREATE (Columns, Indexes, Check, PK, FK)
                   200, // CREATE (Schemas)
                   200, // CREATE (Users)
                   50, // CREATE (Rules)
                   200, // CREATE (Defaults)
                   500, // CREATE (StoredProcedures)
                   510, // CREATE (Functions)
                   500, // CREATE (Views)
                   25, // COMMENT
                   450, // EXEC SP_ADDEXTENDEDPROPERTY
                   25, // COMMENT (Schema)
                   450, // EXEC SP_ADDEXTENDEDPROPERTY (Schema)
                   35, // REFERENCES PERMISSION
                   425, // SP_ADDROLEMEMBER
                   440, // EXEC SP_ADDEXTENDEDPROPERTY (SP)
                   460, // EXEC SP_ADDEXTENDEDPROPERTY (SP Parameter)
                   441, // EXEC SP_ADDEXTENDEDPROPERTY (Function)
                   461, // EXEC SP_ADDEXTENDEDPROPERTY (Function Parameter)
                   470, // EXEC SP_ADDEXTENDEDPROPERTY (Users)
                   300 // CREATE TRIGGER
                 };
  }
}
