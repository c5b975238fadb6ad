/*
 * Holds the outcome of one address lookup as plain settable properties, and builds it from a raw
 * inquiry record through CreateFromResponse. That factory copies the raw fields across one to one,
 * with a few exceptions. It turns the carrier route sort indicator into text. It casts the numeric
 * return status to AddressInquiryResponseCode. It takes the street line from the layout when the
 * layout has a non-empty one. The factory never sets AddressRecords, so it stays null unless a
 * caller fills it.
 */
using System;
using System.Collections.Generic;
using GarbeNix.Common.AddressVerification.Zip4Wrapper;

namespace GarbeNix.Common.AddressVerification {
    public class VerficationResult {
        public VerficationResult() { }

        public string AbbreviatedCity { get; set; }

        public string Address { get; set; }

        public string Address2 { get; set; }

        public string AddressKey { get; set; }

        public string CarrierRoute { get; set; }

        public string CarrierRouteRateSortIndicator { get; set; }

        public string City { get; set; }

        public string CountyCode { get; set; }

        public string DeliveryPoint { get; set; }

        public string FirmName { get; set; }

        public string FirstPostDirection { get; set; }

        public string FirstPreDirection { get; set; }

        public string FirstSuffix { get; set; }

        /// <summary>
        /// Copied from nLookupStatus as a raw int with no mapping, so callers must interpret the
        /// number themselves.
        /// </summary>
        public int LookupStatus { get; set; }

        public string MainPostOfficeOutputCity { get; set; }

        public string MainPostOfficeOutputState { get; set; }

        public string MatchedPrimaryNumber { get; set; }

        public string MatchedSecondaryNumber { get; set; }

        public string PrimaryName { get; set; }

        public string PrimaryNumber { get; set; }

        /// <summary>
        /// Set by a direct cast from the record's nReturnStatus, so a number that matches no named
        /// member is kept as that unnamed enum value.
        /// </summary>
        public AddressInquiryResponseCode ResponseCode { get; set; }

        public string RuralRouteNumber { get; set; }

        public string SecondaryNumber { get; set; }

        public string SecondaryNumberUnit { get; set; }

        public string SecondPostDirection { get; set; }

        public string SecondPreDirection { get; set; }

        public string SecondSuffix { get; set; }

        public string StandardizedOutputCityStateZip { get; set; }

        public string StandardizedPrUrbanizationName { get; set; }

        public string State { get; set; }

        public string ZipCode { get; set; }

        public string ZipCode4 { get; set; }

        /// <summary>
        /// Not filled by CreateFromResponse, so after that call it is null until a caller assigns
        /// it.
        /// </summary>
        public List<AddressRecord> AddressRecords { get; set; }

        /// <summary>
        /// Built by passing the record's szReturnCode text to VerificationFooter.FromResponseFlags,
        /// rather than copied as a string.
        /// </summary>
        public VerificationFooter VerificationFooter { get; set; }

        /// <summary>
        /// The layout argument may be null; it only affects Address. Every other property comes
        /// from parm.
        /// </summary>
        internal static VerficationResult CreateFromResponse(global::AddressVerification.RawAddressInquiry parm, TAbbrSt layout) {
            // A null record is rejected before any field is read, so every property read below can
            // assume parm exists.
            if (parm == null) {
                throw new ArgumentException("parm");
            }

            // Address falls back to szAddressLine when the layout is null or its szAddress is null
            // or empty. For example, with a null layout the record's line is used, and with a
            // non-empty layout szAddress that text wins.
            return new VerficationResult {
                AbbreviatedCity = parm.szAbbrCity,
                Address = !String.IsNullOrEmpty(layout != null ? layout.szAddress : null) ? layout.szAddress : parm.szAddressLine,
                Address2 = parm.szAddressLine2,
                AddressKey = parm.szAddressKey,
                CarrierRoute = parm.szCarrierRoute,
                CarrierRouteRateSortIndicator = parm.nCarrierRouteRateSortIndicator.ToString(),
                City = parm.szCityName,
                CountyCode = parm.szCounty,
                DeliveryPoint = parm.szDeliveryPoint,
                FirmName = parm.szFirmName,
                FirstPostDirection = parm.szFirstPostDirection,
                FirstPreDirection = parm.szFirstPreDirection,
                FirstSuffix = parm.szFirstSuffix,
                LookupStatus = parm.nLookupStatus,
                MainPostOfficeOutputCity = parm.szMainOutputCity,
                MainPostOfficeOutputState = parm.szMainOutputState,
                MatchedPrimaryNumber = parm.szMatchedPrimaryNumber,
                MatchedSecondaryNumber = parm.szMatchedSecondaryNumber,
                PrimaryName = parm.szPrimaryName,
                PrimaryNumber = parm.szPrimaryNumber,
                RuralRouteNumber = parm.szRuralRouteBoxNumber,
                SecondaryNumber = parm.szSecondaryNumber,
                SecondaryNumberUnit = parm.szSecondaryUnitDesignator,
                SecondPostDirection = parm.szSecondPostDirection,
                SecondPreDirection = parm.szSecondPreDirection,
                SecondSuffix = parm.szSecondSuffix,
                StandardizedOutputCityStateZip = parm.szStdOutputCityStateZip,
                StandardizedPrUrbanizationName = parm.szStdPrUrbanizationName,
                State = parm.szState,
                ZipCode = parm.szZipCode,
                ZipCode4 = parm.szZip4,
                ResponseCode = (AddressInquiryResponseCode)parm.nReturnStatus,
                VerificationFooter = VerificationFooter.FromResponseFlags(parm.szReturnCode)
            };
        }
    }
}
