using Google.Protobuf.Reflection;

namespace QuataRo.Tariscope.WebAdministration.Server
{

    /// <summary>
    /// Each number is the value sent on the wire and each OriginalName is the name in the proto.
    /// Changing either breaks peers built from the same proto. An enum field left unset in a
    /// message reads as zero, so an unset error reads as NotImplemented. EventType follows the same
    /// rules, with zero meaning StopService.
    /// </summary>
    public enum ErrorType
    {
        /// <summary>
        /// Not implemented
        /// </summary>
        [OriginalName("ERROR_TYPE_NOT_IMPLEMENTED")] NotImplemented = 0,
        /// <summary>
        /// Occurs when the license received from server is in
        /// [Invalid state](https://www.gemalto.com/informatiefabricage/helpme/sdkc_en_us/LicenseState_8h.html#a46ac9600f2d1a546b78a7b29211a57c4)
        /// </summary>
        [OriginalName("ERROR_TYPE_INVALID_LICENSE")] InvalidLicense = 1,
        /// <summary>
        /// Occurs when the client tries to perform an action which
        /// requires being registered
        /// </summary>
        [OriginalName("ERROR_TYPE_NOT_REGISTERED")] NotRegistered = 2,
        /// <summary>
        /// Configuration with the given id not found
        /// </summary>
        [OriginalName("ERROR_TYPE_CONFIGURATION_NOT_FOUND")] ConfigurationNotFound = 3,
        /// <summary>
        /// Occurs when email subject is empty
        /// </summary>
        [OriginalName("ERROR_TYPE_EMPTY_EMAIL_SUBJECT")] EmptyEmailSubject = 4,
        /// <summary>
        /// Occurs when email body is empty
        /// </summary>
        [OriginalName("ERROR_TYPE_EMPTY_EMAIL_BODY")] EmptyEmailBody = 5,
        /// <summary>
        /// Occurs when email attachment is empty
        /// </summary>
        [OriginalName("ERROR_TYPE_EMPTY_EMAIL_ATTACHMENT")] EmptyEmailAttachment = 6,
    }

    /// <summary>
    /// A public event type
    /// </summary>
    public enum EventType
    {
        /// <summary>
        /// Stop the service
        /// </summary>
        [OriginalName("EVENT_TYPE_STOP_SERVICE")] StopService = 0,
        /// <summary>
        /// Get a service log file
        /// </summary>
        [OriginalName("EVENT_TYPE_GET_LOG")] GetLog = 1,
        /// <summary>
        /// New call
        /// </summary>
        [OriginalName("EVENT_TYPE_NEW_CALL")] NewCall = 2,
        /// <summary>
        ///  Generate report
        /// </summary>
        [OriginalName("EVENT_TYPE_GENERATE_REPORT")] GenerateReport = 3,
    }
}
