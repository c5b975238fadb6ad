namespace ZenleTro
{
    /// <summary>
    /// An application that the updater may update, as listed in the configuration file.
    /// </summary>
    public sealed class ApplicationEntry
    {
        public ApplicationEntry(string productCode, string name)
        {
            ProductCode = productCode;
            Name = name;
        }

        public string ProductCode { get; }

        public string Name { get; }
    }
}
