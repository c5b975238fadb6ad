/*
 * Event recording a file name, stored unchecked in Name.
 */
namespace GarbeNix.UI.Events.Global
{
    public class FileAccessed
    {
        public FileAccessed(string fileName)
        {
            this.Name = fileName;
        }

        public string Name { get; private set; }
    }
}
