// Stand-in for Actipro's ActiproSoftware.Text.Execution, .Outlining, .RegularExpressions.Implementation and
// .Languages.SQL(.Implementation) namespaces, which callers name in using directives; nothing in them is called.

namespace ActiproSoftware.Text.Execution
{
    internal static class NamespaceAnchor
    {
    }
}

namespace ActiproSoftware.Text.Execution.Implementation
{
    internal static class NamespaceAnchor
    {
    }
}

namespace ActiproSoftware.Text.Outlining
{
    internal static class NamespaceAnchor
    {
    }
}

namespace ActiproSoftware.Text.RegularExpressions.Implementation
{
    internal static class NamespaceAnchor
    {
    }
}

namespace ActiproSoftware.Text.Languages.SQL
{
    internal static class NamespaceAnchor
    {
    }
}

namespace ActiproSoftware.Text.Languages.SQL.Implementation
{
    internal static class NamespaceAnchor
    {
    }
}
