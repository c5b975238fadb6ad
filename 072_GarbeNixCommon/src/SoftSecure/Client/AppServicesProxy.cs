using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using GarbeNix.Common.SoftSecure.Model;

namespace GarbeNix.Common.SoftSecure.Client 
{
#pragma warning disable 1591

  [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4918")]
  [System.ComponentModel.DesignerCategoryAttribute("code")]
  [System.Web.Services.WebServiceBindingAttribute(Name="AppServiceSoap", Namespace="http://activation.example/")]
  public class AppServicesProxy : System.Web.Services.Protocols.SoapHttpClientProtocol {
    public AppServicesProxy() : base()
    {
      UseDefaultCredentials = false;
    }
    
    [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://activation.example/Activate", RequestNamespace="http://activation.example/", ResponseNamespace="http://activation.example/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
    public string Activate(string request)
    {
      object[] results = Invoke("Activate", new object[] {
        request});
      return ((string)(results[0]));
    }
    
    [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://activation.example/Deactivate", RequestNamespace="http://activation.example/", ResponseNamespace="http://activation.example/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
    public bool Deactivate(string request)
    {
      object[] results = Invoke("Deactivate", new object[] {
        request});
      return ((bool)(results[0]));
    }
    
    [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://activation.example/Update", RequestNamespace="http://activation.example/", ResponseNamespace="http://activation.example/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
    public string Update(string request)
    {
      object[] results = Invoke("Update", new object[] {
        request});
      return ((string)(results[0]));
    }
    
    [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://activation.example/UpdateAdvise", RequestNamespace="http://activation.example/", ResponseNamespace="http://activation.example/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
    public string UpdateAdvise(string request)
    {
      object[] results = Invoke("UpdateAdvise", new object[] {
        request});
      return ((string)(results[0]));
    }
#pragma warning restore 1591

    /// <summary>Performs activation.</summary>
    /// <param name="activationRequest">Request object to use.</param>
    /// <returns>Activation response.</returns>
    public ActivationResponse PerformActivation(ActivationRequest activationRequest) 
    {
      try {
        return ActivationResponse.FromResponseString(Activate(activationRequest.ToRequestString()));
      } catch {
        return new ActivationResponse(ActivationResult.ServiceUnavailable);
      }
    }

    /// <summary>Performs license update.</summary>
    /// <param name="updateRequest">Update Request object to use.</param>
    /// <returns>Update Response.</returns>
    public UpdateResponse UpdateLicense(UpdateRequest updateRequest) {
      try {
        return UpdateResponse.FromResponseString(Update(updateRequest.ToRequestString()));
      } catch {
        return new UpdateResponse(UpdateResult.ServiceUnavailable);
      }
    }

    /// <summary>Performs update check.</summary>
    /// <param name="upgradeAdvisorRequest">Upgrade Advisor Request object to use.</param>
    /// <returns>Upgrade Advisor Response.</returns>
    public UpdateAdvisorResponse CheckUpdates(UpdateAdvisorRequest upgradeAdvisorRequest) {
      try {
        return UpdateAdvisorResponse.FromResponseString(UpdateAdvise(upgradeAdvisorRequest.ToRequestString()));
      } catch {
        return new UpdateAdvisorResponse(AdvisorResult.ServiceUnavailable);
      }
    }

    /// <summary>Deactivate multiple licenses.</summary>
    /// <param name="licenses">Licenses to deactivate.</param>
    /// <returns>Did it work?</returns>
    public bool DeactivateLicenses(IEnumerable<License> licenses) {
      var activationsToDeactivate = licenses.Select(l => new ActivationRequest(l.OwnedBundle.ActivationKey, EnvironmentInterrogator.Instance.Fingerprint, String.Empty));
      var response = new DeactivationRequest(activationsToDeactivate);
      try {
        // Try to use the new fingerprint.
        if (Deactivate(response.ToRequestString())) {
          return true;
        }
        // If that fails, try using the legacy fingerprint as well.
        response = new DeactivationRequest(licenses.Select(l => new ActivationRequest(l.OwnedBundle.ActivationKey, EnvironmentInterrogator.Instance.LegacyFingerprint, String.Empty)));
        return Deactivate(response.ToRequestString());
      } catch { return false; }
    }
  }
}
