/*
 * A string option naming a test resource, empty by default, whose editor is limited to the given
 * resource types.
 */
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Options
{
	public class TestResourceOption : ComposedOption<string>, ITestElementOption
	{
		public TestResourceOption( string elementName, string title, string description, params string[] allowedResourceTypes )
			: base( elementName, title, description, string.Empty, new TestResourceOptionEditor( allowedResourceTypes ) )
		{
		}

		public void SetAssociatedTestElement( ITestElement element )
		{
			// An editor that does not implement ITestElementOptionEditor never receives the
			// element.
			var editor = Editor as ITestElementOptionEditor;
			if ( editor != null )
			{
				editor.SetAssociatedTestElement( element );
			}
		}
	}
}
