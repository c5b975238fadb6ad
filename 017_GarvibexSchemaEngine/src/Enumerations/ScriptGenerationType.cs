/*
 * Kinds of script step, each with display text that reads before an object name, such as "Drop" or
 * "Rename", and an OrderingKey number. Keys are shared and do not follow declaration order: Alter,
 * Create, AlterAuthorization and TransferSchema all carry 200, while ChangeUserLogin and
 * FullTextCatalogRebuild share 500. Several labels repeat, so the Description alone cannot tell
 * Drop from DropPostCreate or Create from CreatePostRestore.
 */
using System;
using System.ComponentModel;
using System.Linq;
using GarbeNix.Common.Attributes;

namespace Garvibex.SchemaEngine.Enumerations
{
    [Serializable()]
    public enum ScriptGenerationType
    {
        [OrderingKey(0)]
        [Description("No action on")]
        None,
        [OrderingKey(100)]
        [Description("Drop")]
        Drop,
        [OrderingKey(200)]
        [Description("Alter")]
        Alter,
        [OrderingKey(200)]
        [Description("Create")]
        Create,
        [OrderingKey(200)]
        [Description("Alter authorization on")]
        AlterAuthorization,
        /// <summary>
        /// Same label as AlterAuthorization, but key 50 places it below Drop's 100.
        /// </summary>
        [OrderingKey(50)]
        [Description("Alter authorization on")]
        AlterAuthorizationPreDrop,
        [OrderingKey(200)]
        [Description("Transfer schema of")]
        TransferSchema,
        [OrderingKey(500)]
        [Description("Change login for")]
        ChangeUserLogin,
        [OrderingKey(510)]
        [Description("Rename")]
        Rename,
        [OrderingKey(500)]
        [Description("Rebuild")]
        FullTextCatalogRebuild,
        /// <summary>
        /// Both store members carry 25 and both restore members carry 450, so the CLR type variants
        /// sit at the same keys as the plain store and restore members.
        /// </summary>
        [OrderingKey(25)]
        [Description("Store contents of")]
        TableStore,
        [OrderingKey(450)]
        [Description("Restore contents of")]
        TableRestore,
        [OrderingKey(25)]
        [Description("Store contents of")]
        TableStoreForClrTypeAlter,
        [OrderingKey(450)]
        [Description("Restore contents of")]
        TableRestoreForClrTypeAlter,
        [OrderingKey(35)]
        [Description("Remove XML Schema Collection from")]
        RemoveXmlSchemaCollection,
        [OrderingKey(425)]
        [Description("Add XML Schema Collection to")]
        AddXmlSchemaCollection,
        [OrderingKey(440)]
        [Description("Disable foreign keys for restore")]
        DisableForeignKeysForRestore,
        [OrderingKey(460)]
        [Description("Enable foreign keys for restore")]
        EnableForeignKeysForRestore,
        [OrderingKey(441)]
        [Description("Disable DML triggers for restore")]
        DisableDmlTriggersForRestore,
        [OrderingKey(461)]
        [Description("Enable DML triggers for restore")]
        EnableDmlTriggersForRestore,
        [OrderingKey(470)]
        [Description("Create")]
        CreatePostRestore,
        [OrderingKey(300)]
        [Description("Drop")]
        DropPostCreate
    }
}
