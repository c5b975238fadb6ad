/*
 * Concrete renderer that keeps every drawing default of PackageRenderer unchanged.
 */
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.Common.Providers.Ssis2017.Parser {
    internal class Ssis2012PackageRenderer : PackageRenderer {
        public Ssis2012PackageRenderer() {
        }
    }
}
