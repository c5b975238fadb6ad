// Stands in for Microsoft.IdentityModel.Protocols.WSTrust.ChannelFactoryOperations (Windows Identity Foundation
// 3.5): prepares a channel factory for issued-token credentials and opens a channel that carries the token.
// The stand-in has no WS-Security: a channel is only opened without a token; asking for one with a token is refused.
namespace Microsoft.IdentityModel.Protocols.WSTrust
{
    using System;
    using System.IdentityModel.Tokens;
    using System.ServiceModel;

    public static class ChannelFactoryOperations
    {
        public static void ConfigureChannelFactory<T>(ChannelFactory<T> channelFactory)
        {
            if (channelFactory == null)
            {
                throw new ArgumentNullException("channelFactory");
            }
        }

        public static T CreateChannelWithIssuedToken<T>(ChannelFactory<T> channelFactory, SecurityToken issuedToken)
        {
            if (issuedToken != null)
            {
                throw new NotSupportedException("Issued-token (WS-Trust) channels are not available.");
            }
            return channelFactory.CreateChannel();
        }
    }
}
