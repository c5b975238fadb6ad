/*
 * Collects text in memory like StringWriter, but reports UTF-8 instead of UTF-16 as its encoding.
 */
namespace InputCaching {
    internal class Utf8StringWriter : System.IO.StringWriter {
        public Utf8StringWriter() {
        }
        public override System.Text.Encoding Encoding {
            get {
                return System.Text.Encoding.UTF8;
            }
        }
    }
}
