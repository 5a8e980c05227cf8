using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.Logic.Calls;
using QuataRo.Tariscope.Parsers.Client;
using System;
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.Parser.Parsers.Ribbon
{
    /// <summary>
    /// Holds the values read from one Accounting-Request; unset numbers stay 0, unset text stays
    /// null, unset times stay DateTime.MinValue.
    /// </summary>
    public class Attributes
    {
        /// <summary>
        /// Taken from the RADIUS header, it bounds the attribute walk.
        /// </summary>
        public int PacketLength;
        /// <summary>
        /// Never filled by the parser.
        /// </summary>
        public int Authenticator;
        /// <summary>
        /// Filled from standard attribute 44 when no VSA header precedes it.
        /// </summary>
        public string AcctSessionId; //0x2C
        /// <summary>
        /// Stored in CallSessions and used to detect repeated packets; must be present for a call
        /// to be saved.
        /// </summary>
        public string AcctMultiSessionId; //0x32
        /// <summary>
        /// Filled from vendor type 60; when present, the packet is discarded as an ingress leg.
        /// </summary>
        public int NETSessionIngressCallId;
        /// <summary>
        /// NET-Session-Egress-CallId, specifies the session egress call Id. Vendor
        ///specific extension.
        /// </summary>
        public int NETSessionEgressCallId;
        /// <summary>
        /// NET-Session-Generic-Id, specifies a generic Id unique to this session.
        /// Vendor specific extension.
        /// </summary>
        public int NETSessionGenericId;
        /// <summary>
        /// NET-Routing-Table-Number, specifies the routing table index Id. Vendor
        /// specific extension.
        /// </summary>
        public int NETRoutingTableNumber;
        /// <summary>
        /// NET-Ingress-Signaling-Group, specifies the ingress signaling group Id.
        /// Vendor specific extension.
        /// </summary>
        public int NETIngressSignalingGroup;
        /// <summary>
        /// NET-Egress-Signaling-Group, specifies the egress signaling group Id.
        /// Vendor specific extension.
        /// </summary>
        public int NETEgressSignalingGroup;
        /// <summary>
        /// NET-Primary-Routing-Number, records the Routing Number of the primary
        /// route. Vendor specific extension.
        /// </summary>
        public string NETPrimaryRoutingNumber;
        /// <summary>
        /// NET-Egress-Final-Routing-Num, records the Routing Number of %$xparam
        /// param (RA-410) or a child route (if used). Vendor specific extension.
        /// </summary>
        public string NETEgressFinalRoutingNum;
        /// <summary>
        /// NET-Ingress-Channel-Number, records the channelized T1/E1 channel
        /// number of the Ingress channel. Vendor specific extension.
        /// </summary>
        public int NETIngressChannelNumber;
        /// <summary>
        /// NET-Egress-Channel-Number, records the channelized T1/E1 channel
        /// number of the Egress channel. Vendor specific extension.
        /// </summary>
        public int NETEgressChannelNumber;
        /// <summary>
        /// NET-Call-Type, records the type of call. Vendor specific extension.
        /// </summary>
        public int NETCallType;
        /// <summary>
        /// NET-Call-Origin, records the direction of the call (see dictionary file).
        /// Vendor specific extension.
        /// </summary>
        public int NETCallOrigin;
        /// <summary>
        /// NET-Calling-Number, records the calling party's number, normalized or not
        ///normalized according to the global setting of the system. Vendor
        ///specific extension.
        /// </summary>
        public string NETCallingNumber;
        /// <summary>
        /// NET-Called-Number, records the called party's number, normalized or not
        ///normalized according to the global setting of the system. Vendor
        ///specific extension.
        /// </summary>
        public string NETCalledNumber;
        /// <summary>
        /// NET-Calling-Name, records the calling (source) party name received
        ///from signaling as identified by the user parameter settings on a per-
        ///message basis configured via CLI command. Vendor specific.
        /// </summary>
        public string NETCallingName;
        /// <summary>
        /// NET-SessionDC-Cause, records the disconnect cause of the session (see
        ///dictionary file). Vendor specific extension.
        /// </summary>
        public int NETDisconnectCause;
        /// <summary>
        /// NET-SessionDC-Abort-Cause, records the disconnect cause of the session
        ///(see dictionary file). Vendor specific extension.
        /// </summary>
        public int NETAbortCause;
        /// <summary>
        /// NET-Ingress-Channel-Id, records the unique Id for the ingress channel
        ///within this session. Vendor specific extension.
        /// </summary>
        public string NETIngressChannelId;
        /// <summary>
        /// NET-Egress-Channel-Id, records the unique Id for the Egress channel
        ///within this session. Vendor specific extension.
        /// </summary>
        public string NETEgressChannelId;
        /// <summary>
        /// NET-Call-Priority, records the priority level of the call as defined by
        ///the customer. Vendor specific extension.
        /// </summary>
        public string NETCallPriority;
        /// <summary>
        /// NET-Recording-Type, records the type of media being recorded (see
        ///dictionary file). Vendor specific extension.
        /// </summary>
        public string NETRecordingType;
        /// <summary>
        /// NET-Recording-Leg, if NET-Recording-Type is not 0 (NONE), the
        ///NET-Recording-Leg value is: INGRESS if the packet is sent because of
        ///ingress logic; EGRESS if sent because of egress logic; and ALL when
        ///sent because the session was disconnected. Vendor specific extension.
        /// </summary>
        public string NETRecordingLeg;
        /// <summary>
        /// NET-Setup-Time-UnixEpoch, reports the setup Time of a session in
        ///seconds using UNIX Epoch time. Vendor specific extension.
        /// </summary>
        public DateTime NETSetupTime;
        /// <summary>
        /// NET-Alert-Time-UnixEpoch, reports the time of the Alerting state of the
        /// session in seconds using UNIX Epoch time. Vendor specific extension.
        /// </summary>
        public DateTime NETAlertTime;
        /// <summary>
        /// NET-Connect-Time-UnixEpoch, reports the time that a session entered the
        /// Connect state. Vendor specific extension.
        /// </summary>
        public DateTime NETConnectTime;
        /// <summary>
        /// NET-Disconnect-Time-UnixEpoch, reports the disconnect time of a session in
        /// seconds using UNIX Epoch time from within the BSX Server. Vendor specific
        /// extension.
        /// </summary>
        public DateTime NETDisconnectTime;
        /// <summary>
        /// NET-Call-Duration, reports the duration of the complete session. Vendor
        /// specific extension.
        /// </summary>
        public int NETCallDuration;
        /// <summary>
        /// NET-Redirect-Number, records the redirecting number. Vendor specific
        /// extension.
        /// </summary>
        public string NETRedirectNumber;
        /// <summary>
        /// NET-Disconnect-Initiator, records who initiated the disconnect, the calling
        /// party, the called party, or the network (see dictionary file). Vendor specific
        /// extension.
        /// </summary>
        public int NETDisconnectInitiator;
        /// <summary>
        /// NET-Ingress-Local-Addr - Address:Port What is shown as packets Incoming destination
        /// </summary>
        public string NETIngressLocalAddr;
        /// <summary>
        /// NET-Ingress-Remote-Addr - Address:Port What is shown as packets Incoming source
        /// </summary>
        public string NETIngressRemoteAddr;
        /// <summary>
        /// NET-Egress-Local-Addr - Address:Port What is shown as packets Outgoing source
        /// </summary>
        public string NETEgressLocalAddr;
        /// <summary>
        /// NET-Egress Remote-Addr - Address:Port What is shown as packets Outgoing destination
        /// </summary>
        public string NETEgressRemoteAddr;
        /// <summary>
        /// NET-Asserted-ID, used to identify the calling number when it carries an extension
        /// </summary>
        public string NETPAssertedID;
    }
}
