/*
 * Builds one generated value from an attached output-settings object and keeps the most recent
 * value so it can be read again or replaced from outside. Change notifications raised by the
 * settings are forwarded as this output's own, and the Settings setter keeps that subscription
 * matched to whichever settings object is current. ToXElement and FromXElement write and read a
 * DataGeneratorOutput element that holds a Name attribute, an Id attribute and the settings as a
 * child element.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.Globalization;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Exceptions;
using GarbeNix.DataGeneration.Factories;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.DefaultDataGenerator
{
	[Export(typeof(IDataGeneratorOutput))]
	public sealed class DefaultDataGeneratorOutput : IDataGeneratorOutput
	{
		private const string DataGeneratorOutputElementName = "DataGeneratorOutput";
		/// <summary>
		/// Id returns this one Guid for every instance, so it identifies the kind of output rather
		/// than a single output; ToXElement writes it as the Id attribute.
		/// </summary>
		private const string DefaultDataGeneratorOutputGuid = "86C8C662-9624-482F-8470-00F5975E3549";
		private const string IdAttributeName = "Id";
		private const string NameAttributeName = "Name";
		private static readonly Guid DefaultDataGeneratorOutputId = new Guid(DefaultDataGeneratorOutputGuid);

		private object _generatedValue;
		private string _name;
		private IDataGeneratorOutputSettings _settings;

		public DefaultDataGeneratorOutput()
		{
		}

		public DefaultDataGeneratorOutput(string name, IDataGeneratorOutputSettings settings)
		{
			Name = name;
			Settings = settings;
		}

		#region Implementation of IDataGeneratorOutput

		public Guid Id
		{
			get { return DefaultDataGeneratorOutputId; }
		}

		public string Name
		{
			get { return _name; }
			set
			{
				if (Equals(value, _name))
				{
					return;
				}
				_name = value;
				RaisePropertyChanged(NameAttributeName);
			}
		}

		public IDataGeneratorOutputSettings Settings
		{
			get { return _settings; }
			// The handler is removed from the old settings before it is added to the new ones, so
			// a replaced settings object stops forwarding its changes here and is no longer held
			// by this subscription.
			private set
			{
				if (Equals(value, _settings))
				{
					return;
				}

				if (_settings != null)
				{
					_settings.PropertyChanged -= OnSettingsPropertyChanged;
				}

				_settings = value;

				if (_settings != null)
				{
					_settings.PropertyChanged += OnSettingsPropertyChanged;
				}

				RaisePropertyChanged("Settings");
			}
		}

		public void ClearGeneratedValues()
		{
			_generatedValue = null;
		}

		/// <summary>
		/// The copy gets its own clone of the settings so the two can be edited separately; the
		/// cached generated value is not carried over and starts as null.
		/// </summary>
		public object Clone()
		{
			return new DefaultDataGeneratorOutput
				{
					Name = Name,
					Settings = Settings != null ? (IDataGeneratorOutputSettings)Settings.Clone() : null
				};
		}

		public void FromXElement(XElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException("element");
			}
			if (element.Name.LocalName != DataGeneratorOutputElementName)
			{
				throw new ArgumentException(String.Format(CultureInfo.CurrentCulture, Strings.The_element_name_was_not_equal_to_XXX, DataGeneratorOutputElementName), "element");
			}

			Name = element.GetChildAttributeValue(NameAttributeName);
			// The factory picks a settings object from the child elements, and going through the
			// setter rewires change forwarding to it.
			Settings = DataGeneratorOutputSettingsFactory.GetSettingsFromXElement(element.Elements());
		}

		public object GenerateOutput()
		{
			if (Settings == null)
			{
				throw new SettingsException("The output settings can not be null.");
			}

			// If a column is attached but excluded from generation, the result is null and the
			// cached value from an earlier call stays as it was.
			if (Settings.DataGenerationColumn != null && !Settings.DataGenerationColumn.IsIncludedInDataGeneration)
			{
				return null;
			}

			object output = Settings.GenerateOutput();
			_generatedValue = output;
			return output;
		}

		public object GetGeneratedValue()
		{
			return _generatedValue;
		}

		private void OnSettingsPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e == null)
			{
				return;
			}
			// The same property name is passed on, so anything bound to this output also sees
			// changes made inside its settings.
			RaisePropertyChanged(e.PropertyName);
		}

		public void SetGeneratedValue(object value)
		{
			_generatedValue = value;
		}

		public XElement ToXElement()
		{
			var element = new XElement(DataGeneratorOutputElementName, Name.ToXAttribute(NameAttributeName), Id.ToXAttribute(IdAttributeName));
			if (Settings != null)
			{
				element.Add(Settings.ToXElement());
			}

			return element;
		}
		#endregion

		#region Implementation of INotifyPropertyChanged

		public event PropertyChangedEventHandler PropertyChanged;

		[NotifyPropertyChangedInvocator]
		private void RaisePropertyChanged(string propertyName)
		{
			PropertyChanged.Raise(this, propertyName);
		}

		#endregion
	}
}
