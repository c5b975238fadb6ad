using System;
using System.Text;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    /// <summary>
    /// Assembly item that contains a container of Assembly info and the binary itself
    /// </summary>
    public class AssemblyItem : IAssemblyItem
    {
        /// <summary>
        /// Empty Constructor 
        /// </summary>
        public AssemblyItem() { }

        /// <summary>
        /// Constructor for: AssemblyItem
        /// </summary>
        /// <param name="assemblyItem">Assembly Item</param>
        public AssemblyItem(IAssemblyItem assemblyItem)
        {
            Id = assemblyItem.Id;
            EntryPointUniqueId = assemblyItem.EntryPointUniqueId;
            // Only the array reference is copied, so both items share the same content bytes.
            Content = assemblyItem.Content;
            IsEntryPoint = assemblyItem.IsEntryPoint;
            Name = assemblyItem.Name;
            AssemblyVersion = assemblyItem.AssemblyVersion;
            LastPublishedDate = assemblyItem.LastPublishedDate;
        }

        /// <summary>
        /// Id getter and setter for the AssemblyId Column
        /// </summary>
        public virtual long Id { get; set; }

        /// <summary>
        /// Id getter and setter for the EntryPointAssemblyId Column
        /// </summary>
        public virtual Guid EntryPointUniqueId { get; set; }

        /// <summary>
        /// Content getter and setter for the AssemblyContent Column
        /// </summary>
        public virtual byte[] Content { get; set; }

        /// <summary>
        /// getter and setter for the IsEntryPoint Column
        /// </summary>
        public virtual bool IsEntryPoint { get; set; }

        /// <summary>
        /// Name getter and setter for the AssemblyName Column
        /// </summary>
        public virtual string Name { get; set; }

        /// <summary>
        /// AssemblyVersion getter and setter for the AssemblyVersion Column
        /// </summary>
        public virtual string AssemblyVersion { get; set; }

        /// <summary>
        /// LastPublishedDate getter and setter for the LastPublishedDate Column
        /// </summary>
        public virtual DateTime LastPublishedDate { get; set; }

        /// <summary>
        /// Compresses the bytes to a Base64 string and stores that string as UTF-8 bytes, so the
        /// result is text and not raw compressed data.
        /// </summary>
        public static byte[] CompressArray(byte[] array)
        {
            return Encoding.UTF8.GetBytes(ArrayCompression.CompressToBase64String(array));
        }

        /// <summary>
        /// Reverses CompressArray: reads the bytes as UTF-8 Base64 text before decompressing, so it
        /// only accepts arrays produced that way.
        /// </summary>
        public static byte[] DecompressArray(byte[] compressedBytes)
        {
            return ArrayCompression.DecompressFromBase64String(Encoding.UTF8.GetString(compressedBytes));
        }
    }
}
