namespace GarbeNix.LegiTest.VsExtension.DataConverters
{
  using System.Collections;
  using System.Linq;
  using System.Runtime.InteropServices;

  using Telerik.Windows.DragDrop.Behaviors;

  using GarbeNix.LegiTest.Contracts.Core;
  using GarbeNix.LegiTest.VsExtension.Helper;

  /// <summary>
  /// Converts dragged element factories and menu items into the objects they produce.
  /// </summary>
  [ComVisible(false)]
  public sealed class ElementFactoryConverter : DataConverter
    {

        /// <summary>
        /// Converts the data to the specified format.
        /// </summary>
        /// <param name="data">The data to convert.</param>
        /// <param name="format">The format to which the data should be converted.</param>
        /// <returns>
        /// Returns the converted data.
        /// </returns>
        public override object ConvertTo(object data, string format)
        {
            // With nothing dragged there is nothing to convert; returning null signals the drop
            // has no payload.
            if (data == null)
            {
                return null;
            }

            // Formats are tried in a fixed order: assertions, assets, steps, objects, then menu
            // items, and the first one present wins even if the data carries several.
            var assertions = DataObjectHelper.GetData(data, typeof(IElementFactory<ITestAssertion>), false) as IEnumerable;

            if (assertions != null)
            {
                // Select is lazy, so Create runs each time the result is enumerated, and
                // enumerating twice creates two sets of elements.
                return assertions.OfType<IElementFactory<ITestAssertion>>().Select(x => x.Create());
            }

            var assets = DataObjectHelper.GetData(data, typeof(IElementFactory<ITestAsset>), false) as IEnumerable;

            if (assets != null)
            {
                return assets.OfType<IElementFactory<ITestAsset>>().Select(x => x.Create());
            }

            var steps = DataObjectHelper.GetData(data, typeof(IElementFactory<ITestStepAction>), false) as IEnumerable;

            if (steps != null)
            {
                return steps.OfType<IElementFactory<ITestStepAction>>().Select(x => x.Create());
            }

            var objects = DataObjectHelper.GetData(data, typeof(IElementFactory<ITestObject>), false) as IEnumerable;

            if (objects != null)
            {
                return objects.OfType<IElementFactory<ITestObject>>().Select(x => x.Create());
            }

            // Menu items are not created by a factory; their existing PayloadObject is passed
            // through as the drop payload.
            var messageObjects = DataObjectHelper.GetData(data, typeof(MessageMenuItem), false) as IEnumerable;

            if (messageObjects != null)
            {
                return messageObjects.OfType<MessageMenuItem>().Select(x => x.PayloadObject);
            }

            // Data in none of the supported formats converts to null, matching the null-input
            // case.
            return null;
        }

        /// <summary>
        /// Gets the convert to formats.
        /// </summary>
        /// <returns>
        /// Returns the supported formats.
        /// </returns>
        public override string[] GetConvertToFormats()
        {
            // The order here matches the order of the checks in ConvertTo; a new format must be
            // added to both lists to be converted.
            return new[]
            {
                typeof(IElementFactory<ITestAssertion>).FullName,
                typeof(IElementFactory<ITestAsset>).FullName,
                typeof(IElementFactory<ITestStepAction>).FullName,
                typeof(IElementFactory<ITestObject>).FullName,
                typeof(MessageMenuItem).FullName
            };
        }
    }
}
