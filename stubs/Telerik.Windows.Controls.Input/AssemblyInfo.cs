// Stand-in for Telerik.Windows.Controls.Input (Telerik UI for WPF): maps the Telerik XAML namespace to the stand-in's CLR namespaces.
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]
