namespace GarbeNix.Common.AddressVerification.Zip4Wrapper
{
    /// <summary>
    /// The return status of an address inquiry. A multiple response and a default match (where a more
    /// specific address could be found) are the two answers that come with candidate records.
    /// </summary>
    public enum AddressInquiryResponseCode
    {
        MultipleAddressesFound = 22,
        MultipleResponse = MultipleAddressesFound,
        ExactMatch = 31,
        DefaultMatch = 32,
        MoreSpecificAddressCouldBeFound = DefaultMatch
    }
}
