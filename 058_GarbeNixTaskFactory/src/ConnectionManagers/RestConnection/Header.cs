/*
 * Gives the connection managers a header type built on RestRequestHeader, filled either from a
 * name and value or left empty.
 */
using GarbeNix.Common.Rest;

using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    public class Header : RestRequestHeader
    {
        #region constructors
        public Header(string name, string value)
        {
            Name = name;
            Value = value;
        }
        public Header()
        {
        }
        #endregion
    }
}
