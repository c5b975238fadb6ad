using System;
using System.Collections.Generic;
using GarbeNix.TaskFactory.Components.Destinations.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnectionManager;
using GarbeNix.TaskFactory.ConnectionManagers.Tests;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class RestDestinationTests
    {
        [Fact]
        public void ColumnValueWithADollarSignIsPostedAsWritten()
        {
            Assert.Equal(new[] { "{\"price\":\"$0.99\"}" }, Post("Price", "$0.99"));
        }

        [Fact]
        public void PlaceholderOfAColumnNameWithBracketsIsFilled()
        {
            Assert.Equal(new[] { "{\"price\":\"4.50\"}" }, Post("Price[USD]", "4.50"));
        }

        [Fact]
        public void ReferenceToAColumnThatCameBackUnderANewLineageIdIsRepaired()
        {
            var h = new Harness(typeof(RestDestination));
            h.Attach(0, ("CustomerId", DataType.DT_WSTR, 20));
            var lineageId = h.SourceOutput.OutputColumnCollection[0].LineageID;
            h.SetProperty("End Point", "http://127.0.0.1/customers/{{#" + (lineageId + 1000) + "|CustomerId}}");

            h.Wrapper.ReinitializeMetaData();

            Assert.Equal("http://127.0.0.1/customers/{{#" + lineageId + "|CustomerId}}",
                h.Component.CustomPropertyCollection["End Point"].Value);
        }

        /// <summary>Sends one row through the destination, with a post body that refers to the column, and returns the bodies the endpoint got.</summary>
        private static List<string> Post(string columnName, string value)
        {
            var bodies = new List<string>();
            using (var server = new LocalHttpServer((request, response) => { bodies.Add(LocalHttpServer.ReadBody(request)); return null; }))
            {
                var h = new Harness(typeof(RestDestination));
                var cm = new Microsoft.SqlServer.Dts.Runtime.Package().Connections.Add(typeof(RestConnectionManager).AssemblyQualifiedName);
                cm.ConnectionString = "ProxyPort=0";
                h.Component.RuntimeConnectionCollection["RestConnection"].ConnectionManager = cm;
                h.Attach(0, (columnName, DataType.DT_WSTR, 20));
                var column = h.UseColumn(0, columnName);
                h.SetProperty("End Point", server.BaseUrl + "prices");
                h.SetProperty("Post Body", "{\"price\":\"{{#" + column.LineageID + "|" + columnName + "}}\"}");

                h.Wrapper.AcquireConnections(null);
                h.Wrapper.PreExecute();
                h.Send(0, new object[] { value });
                return bodies;
            }
        }
    }
}
