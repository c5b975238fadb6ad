using System.ComponentModel;
using System.Xml;
using GarbeNix.TaskFactory.FileGateway;
using Xunit;

namespace GarbeNix.TaskFactory.Tests
{
    public class PropertyPersisterTests
    {
        public class TaskSettings
        {
            [TaskProperty(PersistAs = "Server")]
            public string ServerName { get; set; }

            [TaskProperty]
            public ValidationMode Mode { get; set; }

            [TaskProperty, PasswordPropertyText]
            public string Password { get; set; }
        }

        [Fact]
        public void SaveToXmlAndLoadFromXml_RoundTripIncludingTheSensitivePassword()
        {
            var doc = new XmlDocument();
            var saved = new TaskSettings { ServerName = "srv", Mode = ValidationMode.CleanFile, Password = " p w " };

            var element = PropertyPersister.SaveToXML(saved, doc);
            var loaded = new TaskSettings();
            PropertyPersister.LoadFromXML(loaded, element, null);

            Assert.Equal("srv", element.GetAttribute("Server"));
            Assert.Null(element.Attributes["Password"]);
            Assert.Equal("srv", loaded.ServerName);
            Assert.Equal(saved.Mode, loaded.Mode);
            Assert.Equal(" p w ", loaded.Password);
        }

        [Fact]
        public void PersistObjectToConnectionString_LeavesOutThePassword()
        {
            var settings = new TaskSettings { ServerName = "srv", Password = "secret" };

            var connectionString = (string)PropertyPersister.PersistObjectToConnectionString(settings);

            Assert.Equal("srv", PropertyPersister.GetValueFromConnectionString(connectionString, "Server", string.Empty));
            Assert.DoesNotContain("secret", connectionString);
        }

        [Fact]
        public void PersistObjectToConnectionString_KeepsASemicolonInAValue()
        {
            var settings = new TaskSettings { ServerName = "srv;Mode=2" };

            var connectionString = (string)PropertyPersister.PersistObjectToConnectionString(settings);

            Assert.Equal("srv;Mode=2", PropertyPersister.GetValueFromConnectionString(connectionString, "Server", string.Empty));
        }

        [Fact]
        public void GetValueFromConnectionString_ReadsTheKeyNotALongerKeyEndingInIt()
        {
            const string connectionString = "ProxyUserName=proxyuser;ProxyPort=8080;UserName=me;Port=443;";

            Assert.Equal("me", PropertyPersister.GetValueFromConnectionString(connectionString, "UserName", string.Empty));
            Assert.Equal(443, PropertyPersister.GetValueFromConnectionString<int>(connectionString, "Port", 0));
        }
    }
}
