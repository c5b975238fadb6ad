/*
 * Exception that carries only a message, which is passed straight to the base Exception.
 */
using System;

namespace GarbeNix.Common.AddressVerification.Zip4Wrapper
{
    public class AddressInquiryException : Exception
    {
        public AddressInquiryException(string message) : base(message)
        {

        }
    }
}
