namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011
{
    using System.CodeDom.Compiler;
    using System.Diagnostics;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    
    [GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [DebuggerStepThrough()]
    public class BaseDiscoveryServiceClient : ClientBase<IDiscoveryService>, IDiscoveryService
    {
        public BaseDiscoveryServiceClient()
        {
        }

        public BaseDiscoveryServiceClient(string endpointConfigurationName) :
            base(endpointConfigurationName) { }

        public BaseDiscoveryServiceClient(Binding binding, EndpointAddress remoteAddress) :
            base(binding, remoteAddress) { }

        public BaseDiscoveryServiceClient(string endpointConfigurationName, EndpointAddress remoteAddress) :
            base(endpointConfigurationName, remoteAddress) { }

        public BaseDiscoveryServiceClient(string endpointConfigurationName, string remoteAddress) :
            base(endpointConfigurationName, remoteAddress) { }

        public DiscoveryResponse Execute(DiscoveryRequest request)
        {
            return base.Channel.Execute(request);
        }
    }
}
