using System.Collections.Generic;
using System.CodeDom.Compiler;
using GarbeNix.Common.SoftSecure.Model;
using System.Linq;
using System.Runtime.Versioning;
using System.Web.Services;
using System.Web.Services.Protocols;

namespace GarbeNix.Common.SoftSecure.Client
{
  /// <remarks/>
  [GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4918")]
  [WebServiceBindingAttribute(Name = "AppServiceSoap", Namespace = "http://activation.example/")]
  public class AppServicesProxy : SoapHttpClientProtocol
  {
    #region Construction
    public AppServicesProxy()
    {
      UseDefaultCredentials = false;
    }
    #endregion

    #region Methods
    /// <remarks/>
    [SoapDocumentMethodAttribute("http://activation.example/Activate", RequestNamespace = "http://activation.example/", ResponseNamespace = "http://activation.example/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
    public string Activate(string request)
    {
      return ((string)(Invoke("Activate", new object[] { request })[0]));
    }
    /// <remarks/>
    [SoapDocumentMethodAttribute("http://activation.example/Deactivate", RequestNamespace = "http://activation.example/", ResponseNamespace = "http://activation.example/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
    public bool Deactivate(string request)
    {
      return ((bool)(Invoke("Deactivate", new object[] { request })[0]));
    }
    /// <remarks/>
    [SoapDocumentMethodAttribute("http://activation.example/Update", RequestNamespace = "http://activation.example/", ResponseNamespace = "http://activation.example/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
    public string Update(string request)
    {
      return ((string)(Invoke("Update", new object[] { request })[0]));
    }
    /// <remarks/>
    [SoapDocumentMethodAttribute("http://activation.example/UpdateAdvise", RequestNamespace = "http://activation.example/", ResponseNamespace = "http://activation.example/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
    public string UpdateAdvise(string request)
    {
      return ((string)(Invoke("UpdateAdvise", new object[] { request })[0]));
    }
    public ActivationResponse PerformActivation(ActivationRequest activationRequest)
    {
      try
      {
        return ActivationResponse.FromResponseString(Activate(activationRequest.ToRequestString()));
      }
      catch
      {
        return new ActivationResponse(ActivationResult.ServiceUnavailable);
      }
    }
    public UpdateResponse UpdateLicense(UpdateRequest updateRequest)
    {
      try
      {
        return UpdateResponse.FromResponseString(Update(updateRequest.ToRequestString()));
      }
      catch
      {
        return new UpdateResponse(UpdateResult.ServiceUnavailable);
      }
    }
    public UpdateAdvisorResponse CheckUpdates(UpdateAdvisorRequest upgradeAdvisorRequest)
    {
      try
      {
        return UpdateAdvisorResponse.FromResponseString(UpdateAdvise(upgradeAdvisorRequest.ToRequestString()));
      }
      catch
      {
        return new UpdateAdvisorResponse(AdvisorResult.ServiceUnavailable);
      }
    }
    public bool DeactivateLicenses(IEnumerable<License> licenses)
    {
      DeactivationRequest dr = new DeactivationRequest(licenses.Select(x => new ActivationRequest(x.OwnedBundle.ActivationKey, EnvironmentInterrogator.Instance.Fingerprint, string.Empty)));

      try
      {
        return Deactivate(dr.ToRequestString()) || Deactivate(new DeactivationRequest(licenses.Select(x => new ActivationRequest(x.OwnedBundle.ActivationKey, EnvironmentInterrogator.Instance.LegacyFingerprint, string.Empty))).ToRequestString());
      }
      catch
      {
        return false;
      }
    }
    #endregion
  }
}
