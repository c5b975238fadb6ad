using System;
using System.Xml;
using GarbeNix.TaskFactory.ConnectionManagers.Dynamics;
using Xunit;
using DynamicsCrmConnectionManager = GarbeNix.TaskFactory.ConnectionManagers.Dynamics.DynamicsConnectionManager;

namespace GarbeNix.TaskFactory.ConnectionManagers.Tests
{
    /// <summary>
    /// The Dynamics CRM connection manager saved and loaded as a package would, and its connection.
    /// </summary>
    public class DynamicsConnectionManagerTests
    {
        [Fact]
        public void DynamicsConnectionManager_SavedAndLoaded_AcquiresTheConfiguredConnection()
        {
            var saved = new DynamicsCrmConnectionManager
            {
                ServerHost = "127.0.0.1:8443",
                ServerUser = @"corp\alice",
                ServerPassword = "secret",
                OrganizationName = "Contoso",
                CRMVersion = DynamicsConnection.VersionEnum.Crm2011,
                ServerTimeout = 30,
                ProxyHost = "proxy.local",
                ProxyPort = 8080,
            };
            var doc = new XmlDocument();
            saved.SaveToXML(doc, null);

            var loaded = new DynamicsCrmConnectionManager();
            loaded.LoadFromXML(doc.DocumentElement, null);
            var connection = (DynamicsConnection)loaded.AcquireConnection(null);

            Assert.Equal("127.0.0.1:8443", connection.ServerHost);
            Assert.Equal(@"corp\alice", connection.ServerUser);
            Assert.Equal("secret", connection.ServerPassword);
            Assert.Equal("Contoso", connection.OrganizationName);
            Assert.Equal(DynamicsConnection.VersionEnum.Crm2011, connection.CRMVersion);
            Assert.Equal(30, connection.ServerTimeout);
            // UseProxy is off, so the proxy settings stay on the manager only.
            Assert.Equal(string.Empty, connection.ProxyHost);
            Assert.False(connection.IsConnected());
        }

        [Fact]
        public void DynamicsConnectionManager_SavedPasswordWithSemicolonAndQuote_IsLoadedWhole()
        {
            var saved = new DynamicsCrmConnectionManager { ServerHost = "crm.local", ServerPassword = "se;cr\"et" };
            var doc = new XmlDocument();
            saved.SaveToXML(doc, null);

            var loaded = new DynamicsCrmConnectionManager();
            loaded.LoadFromXML(doc.DocumentElement, null);

            Assert.Equal("se;cr\"et", loaded.GetServerPassword());
        }

        [Fact]
        public void DynamicsConnectionManager_ConnectionStringWithoutPassword_KeepsTheStoredPassword()
        {
            var manager = new DynamicsCrmConnectionManager { ServerPassword = "secret" };

            manager.ConnectionString = "ServerHost=crm.local;ServerUser=bob;";

            Assert.Equal("crm.local", manager.ServerHost);
            Assert.Equal("secret", manager.GetServerPassword());
        }

        [Fact]
        public void DynamicsConnectionManager_LoadFromXml_RejectsAnotherElement()
        {
            var doc = new XmlDocument();
            doc.LoadXml("<RestConnectionManager CONNECTIONSTRING=\"ServerHost=crm.local;\" />");

            var error = Assert.Throws<Exception>(() => new DynamicsCrmConnectionManager().LoadFromXML(doc.DocumentElement, null));

            Assert.Equal("Connection node not found", error.Message);
        }

        [Fact]
        public void DynamicsConnection_FailedConnect_LeavesItDisconnected()
        {
            // Nothing listens on port 1; the failed sign-in is thrown and no half-built client is kept.
            var connection = new DynamicsConnection
            {
                ServerHost = "127.0.0.1:1",
                OrganizationName = "Contoso",
                CRMVersion = DynamicsConnection.VersionEnum.Crm2011,
                ServerTimeout = 5,
            };

            Assert.ThrowsAny<Exception>(() => connection.Connect());
            Assert.False(connection.IsConnected());
        }
    }
}
