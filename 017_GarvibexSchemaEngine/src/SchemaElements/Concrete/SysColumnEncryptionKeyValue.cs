/*
 * Holds one encrypted value of a column encryption key: its column master key id, encrypted bytes
 * and algorithm name, read from columns 2 to 4 of a reader row. IsValid is set when any of those
 * columns is non-null, and the owning key uses it to skip rows without a value. CompareTo orders
 * values by master key id, which the key's comparison relies on when it sorts.
 */
using System;
using System.Text;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [Serializable]
    public class SysColumnEncryptionKeyValue : SysSubEntry, IComparable
    {
        public bool IsValid { get; set; }

        public int ColumnMasterKeyId { get; set; }

        public byte[] EncryptedValue { get; set; }

        public string EncryptionAlgorithmName { get; set; }

        public SysColumnEncryptionKeyValue()
        {
        }

        /// <summary>
        /// Copies the array reference, so both objects share the same bytes.
        /// </summary>
        public SysColumnEncryptionKeyValue(SysColumnEncryptionKeyValue sourceObject)
        {
            this.ColumnMasterKeyId = sourceObject.ColumnMasterKeyId;
            this.EncryptedValue = sourceObject.EncryptedValue;
            this.EncryptionAlgorithmName = sourceObject.EncryptionAlgorithmName;
        }

        public override bool FromDataReader(System.Data.IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(2))
            {
                this.ColumnMasterKeyId = dataReader.GetInt32(2);
                this.IsValid = true;
            }

            if (!dataReader.IsDBNull(3))
            {
                this.IsValid = true;
                // Calling GetBytes with a null buffer returns the field's length, which sizes the
                // array before the second call reads the bytes.
                long fieldOffset = dataReader.GetBytes(3, 0, null, 0, 0);
                this.EncryptedValue = new byte[fieldOffset];
                dataReader.GetBytes(3, 0, this.EncryptedValue, 0, (int)fieldOffset);
            }

            if (!dataReader.IsDBNull(4))
            {
                this.EncryptionAlgorithmName = dataReader.GetString(4);
                this.IsValid = true;
            }

            // Always returns false; the owning key checks IsValid instead.
            return false;
        }

        /// <summary>
        /// Throws ArgumentException for null or for any other type.
        /// </summary>
        public int CompareTo(object obj)
        {
            SysColumnEncryptionKeyValue other = obj as SysColumnEncryptionKeyValue;

            if (other != null)
            {
                return this.ColumnMasterKeyId.CompareTo(other.ColumnMasterKeyId);
            }

            throw new ArgumentException("Cannot compare an object of type SysColumnEncryptionKeyValue with an object of a different type", "obj");
        }
    }
}
