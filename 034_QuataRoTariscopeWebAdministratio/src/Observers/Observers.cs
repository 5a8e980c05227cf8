/*
 * Defines protobuf messages for observer status and configuration requests, plus the reflection
 * holder that builds their shared file descriptor. The static constructor of ObserversReflection
 * decodes an embedded descriptor and links it with the Timestamp and share descriptors.
 * ObserverItem and ConfigurationSetRequest each take their Descriptor from that holder by position
 * in its MessageTypes, so that order matters. Both messages write through InternalWriteTo and
 * CalculateSize, parse through a tag switch in InternalMergeFrom, and keep unrecognised fields in
 * _unknownFields so they survive a round trip. Fields holding their default (empty string, false
 * or null timestamp) are skipped when writing, sizing, hashing and merging.
 */
#pragma warning disable 1591, 0612, 3021, 8981
#region Designer generated code

using pb = global::Google.Protobuf;
using pbc = global::Google.Protobuf.Collections;
using pbr = global::Google.Protobuf.Reflection;
using scg = global::System.Collections.Generic;

namespace QuataRo.Tariscope.WebAdministration.Server.Observers
{

	/// <summary>Holder for reflection information generated from Protos/observers.proto</summary>
	public static class ObserversReflection
	{

		#region Descriptor
		/// <summary>File descriptor for Protos/observers.proto</summary>
		public static pbr::FileDescriptor Descriptor
		{
			// Returns the descriptor built by the static constructor; the runtime runs that
			// constructor before the first access, so callers never see it unset.
			get { return descriptor; }
		}

		/// <summary>
		/// Assigned once in the static constructor and shared by both message classes, whose
		/// Descriptor properties index into its MessageTypes.
		/// </summary>
		private static pbr::FileDescriptor descriptor;

		/// <summary>
		/// Builds the file descriptor on first use of the class; ObserverItem and
		/// ConfigurationSetRequest reach it through their static Descriptor properties.
		/// </summary>
		static ObserversReflection()
		{
			// The embedded text is base64 of a serialized descriptor; it is decoded to bytes here
			// and passed to FromGeneratedCode below, so it must not be edited by hand.
			byte[] descriptorData = global::System.Convert.FromBase64String(
				string.Concat(
				  "ChZQcm90b3Mvb2JzZXJ2ZXJzLnByb3RvEglvYnNlcnZlcnMaH2dvb2dsZS9w",
				  "cm90b2J1Zi90aW1lc3RhbXAucHJvdG8aElByb3Rvcy9zaGFyZS5wcm90byLE",
				  "AgoMT2JzZXJ2ZXJJdGVtEhQKDGluc3RhbmNlTmFtZRgBIAEoCRIpCgVzdGFy",
				  "dBgCIAEoCzIaLmdvb2dsZS5wcm90b2J1Zi5UaW1lc3RhbXASKwoHbGFzdENk",
				  "chgDIAEoCzIaLmdvb2dsZS5wcm90b2J1Zi5UaW1lc3RhbXASLAoIbGFzdENh",
				  "bGwYBCABKAsyGi5nb29nbGUucHJvdG9idWYuVGltZXN0YW1wEi4KCmxhc3RS",
				  "ZXBvcnQYBSABKAsyGi5nb29nbGUucHJvdG9idWYuVGltZXN0YW1wEiwKCGxh",
				  "c3RQaW5nGAYgASgLMhouZ29vZ2xlLnByb3RvYnVmLlRpbWVzdGFtcBIdChVp",
				  "c0RhdGFTb3VyY2VDb25uZWN0ZWQYByABKAgSGwoTaXNEYXRhYmFzZUNvbm5l",
				  "Y3RlZBgIIAEoCCJVChdDb25maWd1cmF0aW9uU2V0UmVxdWVzdBIUCgxpbnN0",
				  "YW5jZU5hbWUYASABKAkSFAoMb2JzZXJ2ZXJOYW1lGAIgASgJEg4KBmNvbmZp",
				  "ZxgDIAEoCSJCChRDb25maWd1cmF0aW9uUmVxdWVzdBIUCgxpbnN0YW5jZU5h",
				  "bWUYASABKAkSFAoMb2JzZXJ2ZXJOYW1lGAIgASgJIlYKFUNvbmZpZ3VyYXRp",
				  "b25SZXNwb25zZRIhCgVlcnJvchgBIAEoDjIQLnNoYXJlLkVycm9yVHlwZUgA",
				  "EhAKBmNvbmZpZxgCIAEoDEgAQggKBnJlc3VsdCIeCgZSZXBvcnQSFAoMaW5z",
				  "dGFuY2VOYW1lGAEgASgJIlAKDlJlcG9ydFJlc3BvbnNlEiEKBWVycm9yGAEg",
				  "ASgOMhAuc2hhcmUuRXJyb3JUeXBlSAASEQoHc3VjY2VzcxgCIAEoCEgAQggK",
				  "BnJlc3VsdCIyCgpDYWxsUmVwb3J0EhQKDGluc3RhbmNlTmFtZRgBIAEoCRIO",
				  "CgZjYWxsSWQYAiABKAMygAUKCU9ic2VydmVycxI1CgVTdGFydBIRLm9ic2Vy",
				  "dmVycy5SZXBvcnQaGS5vYnNlcnZlcnMuUmVwb3J0UmVzcG9uc2USPwoPRGF0",
				  "YWJhc2VDb25uZWN0EhEub2JzZXJ2ZXJzLlJlcG9ydBoZLm9ic2VydmVycy5S",
				  "ZXBvcnRSZXNwb25zZRJCChJEYXRhYmFzZURpc2Nvbm5lY3QSES5vYnNlcnZl",
				  "cnMuUmVwb3J0Ghkub2JzZXJ2ZXJzLlJlcG9ydFJlc3BvbnNlEkEKEURhdGFz",
				  "b3VyY2VDb25uZWN0EhEub2JzZXJ2ZXJzLlJlcG9ydBoZLm9ic2VydmVycy5S",
				  "ZXBvcnRSZXNwb25zZRJEChREYXRhc291cmNlRGlzY29ubmVjdBIRLm9ic2Vy",
				  "dmVycy5SZXBvcnQaGS5vYnNlcnZlcnMuUmVwb3J0UmVzcG9uc2USOwoLQ2Ry",
				  "UmVjZWl2ZWQSES5vYnNlcnZlcnMuUmVwb3J0Ghkub2JzZXJ2ZXJzLlJlcG9y",
				  "dFJlc3BvbnNlEkAKDENhbGxSZWNlaXZlZBIVLm9ic2VydmVycy5DYWxsUmVw",
				  "b3J0Ghkub2JzZXJ2ZXJzLlJlcG9ydFJlc3BvbnNlElUKEEdldENvbmZpZ3Vy",
				  "YXRpb24SHy5vYnNlcnZlcnMuQ29uZmlndXJhdGlvblJlcXVlc3QaIC5vYnNl",
				  "cnZlcnMuQ29uZmlndXJhdGlvblJlc3BvbnNlElgKEFNldENvbmZpZ3VyYXRp",
				  "b24SIi5vYnNlcnZlcnMuQ29uZmlndXJhdGlvblNldFJlcXVlc3QaIC5vYnNl",
				  "cnZlcnMuQ29uZmlndXJhdGlvblJlc3BvbnNlQjaqAjNTb2Z0UEkuVGFyaXNj",
				  "b3BlLldlYkFkbWluaXN0cmF0aW9uLlNlcnZlci5PYnNlcnZlcnNiBnByb3Rv",
				  "Mw=="));
			// The dependency array passes the Timestamp and share descriptors so that field types
			// referring to them resolve; reading those Descriptor properties initialises them
			// before this one is built.
			descriptor = pbr::FileDescriptor.FromGeneratedCode(descriptorData,
				new pbr::FileDescriptor[] { global::Google.Protobuf.WellKnownTypes.TimestampReflection.Descriptor, global::QuataRo.Tariscope.WebAdministration.Server.ShareReflection.Descriptor, },
				new pbr::GeneratedClrTypeInfo(null, null, new pbr::GeneratedClrTypeInfo[] {
					new pbr::GeneratedClrTypeInfo(typeof(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ObserverItem), global::QuataRo.Tariscope.WebAdministration.Server.Observers.ObserverItem.Parser, new[]{ "InstanceName", "Start", "LastCdr", "LastCall", "LastReport", "LastPing", "IsDataSourceConnected", "IsDatabaseConnected" }, null, null, null, null),
					new pbr::GeneratedClrTypeInfo(typeof(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationSetRequest), global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationSetRequest.Parser, new[]{ "InstanceName", "ObserverName", "Config" }, null, null, null, null),
					new pbr::GeneratedClrTypeInfo(typeof(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationRequest), global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationRequest.Parser, new[]{ "InstanceName", "ObserverName" }, null, null, null, null),
					new pbr::GeneratedClrTypeInfo(typeof(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse), global::QuataRo.Tariscope.WebAdministration.Server.Observers.ConfigurationResponse.Parser, new[]{ "Error", "Config" }, new[]{ "Result" }, null, null, null),
					new pbr::GeneratedClrTypeInfo(typeof(global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report), global::QuataRo.Tariscope.WebAdministration.Server.Observers.Report.Parser, new[]{ "InstanceName" }, null, null, null, null),
					new pbr::GeneratedClrTypeInfo(typeof(global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse), global::QuataRo.Tariscope.WebAdministration.Server.Observers.ReportResponse.Parser, new[]{ "Error", "Success" }, new[]{ "Result" }, null, null, null),
					new pbr::GeneratedClrTypeInfo(typeof(global::QuataRo.Tariscope.WebAdministration.Server.Observers.CallReport), global::QuataRo.Tariscope.WebAdministration.Server.Observers.CallReport.Parser, new[]{ "InstanceName", "CallId" }, null, null, null, null)
				}));
		}
		#endregion

	}
	#region Messages
	/// <summary>
	/// The debugger shows the JSON diagnostic string returned by ToString instead of the type name.
	/// </summary>
	[global::System.Diagnostics.DebuggerDisplayAttribute("{ToString(),nq}")]
	public sealed class ObserverItem : pb::IMessage<ObserverItem>, pb::IBufferMessage
	{
		/// <summary>
		/// One shared parser whose factory creates an empty ObserverItem that InternalMergeFrom
		/// then fills from the input.
		/// </summary>
		private static readonly pb::MessageParser<ObserverItem> _parser = new pb::MessageParser<ObserverItem>(() => new ObserverItem());
		/// <summary>
		/// Holds fields whose tags the switch in InternalMergeFrom does not recognise; it stays
		/// null until such a field is read or merged, and it is written after the known fields.
		/// </summary>
		private pb::UnknownFieldSet _unknownFields;

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public static pb::MessageParser<ObserverItem> Parser { get { return _parser; } }

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public static pbr::MessageDescriptor Descriptor
		{
			// Index 0 matches ObserverItem's position in the GeneratedClrTypeInfo list of the
			// reflection class.
			get { return global::QuataRo.Tariscope.WebAdministration.Server.Observers.ObserversReflection.Descriptor.MessageTypes[0]; }
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		pbr::MessageDescriptor pb::IMessage.Descriptor
		{
			get { return Descriptor; }
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public ObserverItem()
		{
		}

		/// <summary>
		/// Deep copy: the string and bools are copied as values, while each non-null Timestamp is
		/// cloned so changing the copy's timestamps does not touch the source; null timestamps stay
		/// null.
		/// </summary>
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public ObserverItem(ObserverItem other) : this()
		{
			instanceName_ = other.instanceName_;
			start_ = other.start_ != null ? other.start_.Clone() : null;
			lastCdr_ = other.lastCdr_ != null ? other.lastCdr_.Clone() : null;
			lastCall_ = other.lastCall_ != null ? other.lastCall_.Clone() : null;
			lastReport_ = other.lastReport_ != null ? other.lastReport_.Clone() : null;
			lastPing_ = other.lastPing_ != null ? other.lastPing_.Clone() : null;
			isDataSourceConnected_ = other.isDataSourceConnected_;
			isDatabaseConnected_ = other.isDatabaseConnected_;
			_unknownFields = pb::UnknownFieldSet.Clone(other._unknownFields);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public ObserverItem Clone()
		{
			// Delegates to the copy constructor, so the clone owns its own Timestamp instances and
			// unknown field set.
			return new ObserverItem(this);
		}

		/// <summary>Field number for the "instanceName" field.</summary>
		public const int InstanceNameFieldNumber = 1;
		/// <summary>
		/// Starts as empty rather than null; the setter rejects null, so the Length checks
		/// elsewhere never meet a null reference.
		/// </summary>
		private string instanceName_ = "";
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public string InstanceName
		{
			get { return instanceName_; }
			set
			{
				// CheckNotNull throws ArgumentNullException on null; an empty string is allowed
				// and means the field is not written.
				instanceName_ = pb::ProtoPreconditions.CheckNotNull(value, "value");
			}
		}

		/// <summary>Field number for the "start" field.</summary>
		public const int StartFieldNumber = 2;
		/// <summary>
		/// Null means unset: the field is then skipped by InternalWriteTo, CalculateSize,
		/// GetHashCode and MergeFrom.
		/// </summary>
		private global::Google.Protobuf.WellKnownTypes.Timestamp start_;
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public global::Google.Protobuf.WellKnownTypes.Timestamp Start
		{
			get { return start_; }
			set
			{
				// Stores the reference as given, with no copy, so a caller who later changes that
				// Timestamp also changes this message; null clears the field.
				start_ = value;
			}
		}

		/// <summary>Field number for the "lastCdr" field.</summary>
		public const int LastCdrFieldNumber = 3;
		private global::Google.Protobuf.WellKnownTypes.Timestamp lastCdr_;
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public global::Google.Protobuf.WellKnownTypes.Timestamp LastCdr
		{
			get { return lastCdr_; }
			set
			{
				lastCdr_ = value;
			}
		}

		/// <summary>Field number for the "lastCall" field.</summary>
		public const int LastCallFieldNumber = 4;
		private global::Google.Protobuf.WellKnownTypes.Timestamp lastCall_;
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public global::Google.Protobuf.WellKnownTypes.Timestamp LastCall
		{
			get { return lastCall_; }
			set
			{
				lastCall_ = value;
			}
		}

		/// <summary>Field number for the "lastReport" field.</summary>
		public const int LastReportFieldNumber = 5;
		private global::Google.Protobuf.WellKnownTypes.Timestamp lastReport_;
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public global::Google.Protobuf.WellKnownTypes.Timestamp LastReport
		{
			get { return lastReport_; }
			set
			{
				lastReport_ = value;
			}
		}

		/// <summary>Field number for the "lastPing" field.</summary>
		public const int LastPingFieldNumber = 6;
		private global::Google.Protobuf.WellKnownTypes.Timestamp lastPing_;
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public global::Google.Protobuf.WellKnownTypes.Timestamp LastPing
		{
			get { return lastPing_; }
			set
			{
				lastPing_ = value;
			}
		}

		/// <summary>Field number for the "isDataSourceConnected" field.</summary>
		public const int IsDataSourceConnectedFieldNumber = 7;
		/// <summary>
		/// False is the default and is not written; only true appears on the wire, under tag 56.
		/// </summary>
		private bool isDataSourceConnected_;
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public bool IsDataSourceConnected
		{
			get { return isDataSourceConnected_; }
			set
			{
				isDataSourceConnected_ = value;
			}
		}

		/// <summary>Field number for the "isDatabaseConnected" field.</summary>
		public const int IsDatabaseConnectedFieldNumber = 8;
		private bool isDatabaseConnected_;
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public bool IsDatabaseConnected
		{
			get { return isDatabaseConnected_; }
			set
			{
				isDatabaseConnected_ = value;
			}
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public override bool Equals(object other)
		{
			// The as cast yields null for other types, which the typed overload treats as not
			// equal.
			return Equals(other as ObserverItem);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public bool Equals(ObserverItem other)
		{
			if (ReferenceEquals(other, null))
			{
				return false;
			}
			if (ReferenceEquals(other, this))
			{
				return true;
			}
			if (InstanceName != other.InstanceName) return false;
			// object.Equals treats two null timestamps as equal and a null against a set one as
			// unequal, before calling Timestamp's own Equals.
			if (!object.Equals(Start, other.Start)) return false;
			if (!object.Equals(LastCdr, other.LastCdr)) return false;
			if (!object.Equals(LastCall, other.LastCall)) return false;
			if (!object.Equals(LastReport, other.LastReport)) return false;
			if (!object.Equals(LastPing, other.LastPing)) return false;
			if (IsDataSourceConnected != other.IsDataSourceConnected) return false;
			if (IsDatabaseConnected != other.IsDatabaseConnected) return false;
			// Unknown fields count too, so two messages with equal known fields but different
			// unrecognised data compare unequal.
			return Equals(_unknownFields, other._unknownFields);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public override int GetHashCode()
		{
			// Starts at 1 and XORs in the hash of each non-default field, so an empty message
			// hashes to 1; defaults add nothing, matching how they are skipped when writing.
			int hash = 1;
			if (InstanceName.Length != 0) hash ^= InstanceName.GetHashCode();
			if (start_ != null) hash ^= Start.GetHashCode();
			if (lastCdr_ != null) hash ^= LastCdr.GetHashCode();
			if (lastCall_ != null) hash ^= LastCall.GetHashCode();
			if (lastReport_ != null) hash ^= LastReport.GetHashCode();
			if (lastPing_ != null) hash ^= LastPing.GetHashCode();
			if (IsDataSourceConnected != false) hash ^= IsDataSourceConnected.GetHashCode();
			if (IsDatabaseConnected != false) hash ^= IsDatabaseConnected.GetHashCode();
			if (_unknownFields != null)
			{
				hash ^= _unknownFields.GetHashCode();
			}
			return hash;
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public override string ToString()
		{
			return pb::JsonFormatter.ToDiagnosticString(this);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public void WriteTo(pb::CodedOutputStream output)
		{
			output.WriteRawMessage(this);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		void pb::IBufferMessage.InternalWriteTo(ref pb::WriteContext output)
		{
			// Tags are the field number shifted left by 3 ORed with the wire type: field 1 with
			// wire type 2 (length-delimited) gives 1*8+2 = 10.
			if (InstanceName.Length != 0)
			{
				output.WriteRawTag(10);
				output.WriteString(InstanceName);
			}
			if (start_ != null)
			{
				// Field 2, length-delimited: 2*8+2 = 18; WriteMessage writes the nested
				// Timestamp's length before its bytes.
				output.WriteRawTag(18);
				output.WriteMessage(Start);
			}
			if (lastCdr_ != null)
			{
				output.WriteRawTag(26);
				output.WriteMessage(LastCdr);
			}
			if (lastCall_ != null)
			{
				output.WriteRawTag(34);
				output.WriteMessage(LastCall);
			}
			if (lastReport_ != null)
			{
				output.WriteRawTag(42);
				output.WriteMessage(LastReport);
			}
			if (lastPing_ != null)
			{
				output.WriteRawTag(50);
				output.WriteMessage(LastPing);
			}
			if (IsDataSourceConnected != false)
			{
				// Field 7 with wire type 0 (varint) gives 7*8+0 = 56; field 8 below gives 64.
				output.WriteRawTag(56);
				output.WriteBool(IsDataSourceConnected);
			}
			if (IsDatabaseConnected != false)
			{
				output.WriteRawTag(64);
				output.WriteBool(IsDatabaseConnected);
			}
			// Unknown fields go last, after the known fields in ascending field-number order.
			if (_unknownFields != null)
			{
				_unknownFields.WriteTo(ref output);
			}
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public int CalculateSize()
		{
			// Must agree byte for byte with InternalWriteTo, since the result is used to size
			// buffers and length prefixes.
			int size = 0;
			if (InstanceName.Length != 0)
			{
				// One byte for the tag (field numbers up to 15 fit in one byte) plus the length
				// prefix and UTF-8 bytes; InstanceName "abc" gives 1 + 1 + 3 = 5.
				size += 1 + pb::CodedOutputStream.ComputeStringSize(InstanceName);
			}
			if (start_ != null)
			{
				// ComputeMessageSize counts the nested Timestamp's length prefix plus its own
				// encoded size.
				size += 1 + pb::CodedOutputStream.ComputeMessageSize(Start);
			}
			if (lastCdr_ != null)
			{
				size += 1 + pb::CodedOutputStream.ComputeMessageSize(LastCdr);
			}
			if (lastCall_ != null)
			{
				size += 1 + pb::CodedOutputStream.ComputeMessageSize(LastCall);
			}
			if (lastReport_ != null)
			{
				size += 1 + pb::CodedOutputStream.ComputeMessageSize(LastReport);
			}
			if (lastPing_ != null)
			{
				size += 1 + pb::CodedOutputStream.ComputeMessageSize(LastPing);
			}
			if (IsDataSourceConnected != false)
			{
				// One tag byte plus one varint byte holding true.
				size += 1 + 1;
			}
			if (IsDatabaseConnected != false)
			{
				size += 1 + 1;
			}
			if (_unknownFields != null)
			{
				size += _unknownFields.CalculateSize();
			}
			return size;
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public void MergeFrom(ObserverItem other)
		{
			// A null source leaves this message unchanged.
			if (other == null)
			{
				return;
			}
			// Only non-default values are copied, so merging can never reset a field back to empty
			// or false.
			if (other.InstanceName.Length != 0)
			{
				InstanceName = other.InstanceName;
			}
			if (other.start_ != null)
			{
				// Creates a Timestamp only when this side has none, then merges into it rather
				// than taking the source's reference, so the two messages do not share it.
				if (start_ == null)
				{
					Start = new global::Google.Protobuf.WellKnownTypes.Timestamp();
				}
				Start.MergeFrom(other.Start);
			}
			if (other.lastCdr_ != null)
			{
				if (lastCdr_ == null)
				{
					LastCdr = new global::Google.Protobuf.WellKnownTypes.Timestamp();
				}
				LastCdr.MergeFrom(other.LastCdr);
			}
			if (other.lastCall_ != null)
			{
				if (lastCall_ == null)
				{
					LastCall = new global::Google.Protobuf.WellKnownTypes.Timestamp();
				}
				LastCall.MergeFrom(other.LastCall);
			}
			if (other.lastReport_ != null)
			{
				if (lastReport_ == null)
				{
					LastReport = new global::Google.Protobuf.WellKnownTypes.Timestamp();
				}
				LastReport.MergeFrom(other.LastReport);
			}
			if (other.lastPing_ != null)
			{
				if (lastPing_ == null)
				{
					LastPing = new global::Google.Protobuf.WellKnownTypes.Timestamp();
				}
				LastPing.MergeFrom(other.LastPing);
			}
			if (other.IsDataSourceConnected != false)
			{
				IsDataSourceConnected = other.IsDataSourceConnected;
			}
			if (other.IsDatabaseConnected != false)
			{
				IsDatabaseConnected = other.IsDatabaseConnected;
			}
			// Combines both unknown field sets; the result stays null if neither side has any.
			_unknownFields = pb::UnknownFieldSet.MergeFrom(_unknownFields, other._unknownFields);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public void MergeFrom(pb::CodedInputStream input)
		{
			// ReadRawMessage drives InternalMergeFrom over the stream; fields already set stay
			// unless the input supplies them.
			input.ReadRawMessage(this);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		void pb::IBufferMessage.InternalMergeFrom(ref pb::ParseContext input)
		{
			uint tag;
			// ReadTag returns 0 at the end of input, which ends the loop.
			while ((tag = input.ReadTag()) != 0)
			{
				switch (tag)
				{
					default:
						// Unrecognised tags, including a known field number sent with a different
						// wire type, are kept in _unknownFields rather than dropped.
						_unknownFields = pb::UnknownFieldSet.MergeFieldFrom(_unknownFields, ref input);
						break;
					case 10:
					{
						// If tag 10 repeats, the last string read wins.
						InstanceName = input.ReadString();
						break;
					}
					case 18:
					{
						// A repeated tag 18 merges into the existing Timestamp instead of
						// replacing it.
						if (start_ == null)
						{
							Start = new global::Google.Protobuf.WellKnownTypes.Timestamp();
						}
						input.ReadMessage(Start);
						break;
					}
					case 26:
					{
						if (lastCdr_ == null)
						{
							LastCdr = new global::Google.Protobuf.WellKnownTypes.Timestamp();
						}
						input.ReadMessage(LastCdr);
						break;
					}
					case 34:
					{
						if (lastCall_ == null)
						{
							LastCall = new global::Google.Protobuf.WellKnownTypes.Timestamp();
						}
						input.ReadMessage(LastCall);
						break;
					}
					case 42:
					{
						if (lastReport_ == null)
						{
							LastReport = new global::Google.Protobuf.WellKnownTypes.Timestamp();
						}
						input.ReadMessage(LastReport);
						break;
					}
					case 50:
					{
						if (lastPing_ == null)
						{
							LastPing = new global::Google.Protobuf.WellKnownTypes.Timestamp();
						}
						input.ReadMessage(LastPing);
						break;
					}
					case 56:
					{
						// ReadBool reads a varint; any non-zero value becomes true.
						IsDataSourceConnected = input.ReadBool();
						break;
					}
					case 64:
					{
						IsDatabaseConnected = input.ReadBool();
						break;
					}
				}
			}
		}
	}

	[global::System.Diagnostics.DebuggerDisplayAttribute("{ToString(),nq}")]
	public sealed class ConfigurationSetRequest : pb::IMessage<ConfigurationSetRequest>, pb::IBufferMessage
	{
		/// <summary>
		/// Shared parser that creates an empty ConfigurationSetRequest for InternalMergeFrom to
		/// fill.
		/// </summary>
		private static readonly pb::MessageParser<ConfigurationSetRequest> _parser = new pb::MessageParser<ConfigurationSetRequest>(() => new ConfigurationSetRequest());
		private pb::UnknownFieldSet _unknownFields;

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public static pb::MessageParser<ConfigurationSetRequest> Parser { get { return _parser; } }

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public static pbr::MessageDescriptor Descriptor
		{
			// Index 1 matches this type's position in the reflection class's GeneratedClrTypeInfo
			// list.
			get { return global::QuataRo.Tariscope.WebAdministration.Server.Observers.ObserversReflection.Descriptor.MessageTypes[1]; }
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		pbr::MessageDescriptor pb::IMessage.Descriptor
		{
			get { return Descriptor; }
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public ConfigurationSetRequest()
		{
		}

		/// <summary>
		/// Strings are immutable, so copying the references is enough; the unknown field set is
		/// cloned so the copy does not share it.
		/// </summary>
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public ConfigurationSetRequest(ConfigurationSetRequest other) : this()
		{
			instanceName_ = other.instanceName_;
			observerName_ = other.observerName_;
			config_ = other.config_;
			_unknownFields = pb::UnknownFieldSet.Clone(other._unknownFields);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public ConfigurationSetRequest Clone()
		{
			return new ConfigurationSetRequest(this);
		}

		/// <summary>Field number for the "instanceName" field.</summary>
		public const int InstanceNameFieldNumber = 1;
		private string instanceName_ = "";
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public string InstanceName
		{
			get { return instanceName_; }
			set
			{
				instanceName_ = pb::ProtoPreconditions.CheckNotNull(value, "value");
			}
		}

		/// <summary>Field number for the "observerName" field.</summary>
		public const int ObserverNameFieldNumber = 2;
		private string observerName_ = "";
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public string ObserverName
		{
			get { return observerName_; }
			set
			{
				observerName_ = pb::ProtoPreconditions.CheckNotNull(value, "value");
			}
		}

		/// <summary>Field number for the "config" field.</summary>
		public const int ConfigFieldNumber = 3;
		/// <summary>
		/// Empty means unset and is not written; the setter rejects null like the other two string
		/// properties.
		/// </summary>
		private string config_ = "";
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public string Config
		{
			get { return config_; }
			set
			{
				config_ = pb::ProtoPreconditions.CheckNotNull(value, "value");
			}
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public override bool Equals(object other)
		{
			return Equals(other as ConfigurationSetRequest);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public bool Equals(ConfigurationSetRequest other)
		{
			if (ReferenceEquals(other, null))
			{
				return false;
			}
			if (ReferenceEquals(other, this))
			{
				return true;
			}
			if (InstanceName != other.InstanceName) return false;
			if (ObserverName != other.ObserverName) return false;
			// The string == operator compares ordinally, so values differing only in case make the
			// messages unequal.
			if (Config != other.Config) return false;
			return Equals(_unknownFields, other._unknownFields);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public override int GetHashCode()
		{
			// Same scheme as ObserverItem: start at 1 and XOR in only the non-empty strings and
			// the unknown fields.
			int hash = 1;
			if (InstanceName.Length != 0) hash ^= InstanceName.GetHashCode();
			if (ObserverName.Length != 0) hash ^= ObserverName.GetHashCode();
			if (Config.Length != 0) hash ^= Config.GetHashCode();
			if (_unknownFields != null)
			{
				hash ^= _unknownFields.GetHashCode();
			}
			return hash;
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public override string ToString()
		{
			return pb::JsonFormatter.ToDiagnosticString(this);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public void WriteTo(pb::CodedOutputStream output)
		{
			output.WriteRawMessage(this);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		void pb::IBufferMessage.InternalWriteTo(ref pb::WriteContext output)
		{
			// Three length-delimited string fields with tags 10, 18 and 26 (field numbers 1 to 3
			// times 8 plus wire type 2), written in field order.
			if (InstanceName.Length != 0)
			{
				output.WriteRawTag(10);
				output.WriteString(InstanceName);
			}
			if (ObserverName.Length != 0)
			{
				output.WriteRawTag(18);
				output.WriteString(ObserverName);
			}
			if (Config.Length != 0)
			{
				output.WriteRawTag(26);
				output.WriteString(Config);
			}
			if (_unknownFields != null)
			{
				_unknownFields.WriteTo(ref output);
			}
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public int CalculateSize()
		{
			// Example: InstanceName "a", ObserverName empty and Config "xy" give (1+1+1) + (1+1+2)
			// = 7 bytes.
			int size = 0;
			if (InstanceName.Length != 0)
			{
				size += 1 + pb::CodedOutputStream.ComputeStringSize(InstanceName);
			}
			if (ObserverName.Length != 0)
			{
				size += 1 + pb::CodedOutputStream.ComputeStringSize(ObserverName);
			}
			if (Config.Length != 0)
			{
				size += 1 + pb::CodedOutputStream.ComputeStringSize(Config);
			}
			if (_unknownFields != null)
			{
				size += _unknownFields.CalculateSize();
			}
			return size;
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public void MergeFrom(ConfigurationSetRequest other)
		{
			if (other == null)
			{
				return;
			}
			// Non-empty strings replace this message's values; empty ones leave them as they are.
			if (other.InstanceName.Length != 0)
			{
				InstanceName = other.InstanceName;
			}
			if (other.ObserverName.Length != 0)
			{
				ObserverName = other.ObserverName;
			}
			if (other.Config.Length != 0)
			{
				Config = other.Config;
			}
			_unknownFields = pb::UnknownFieldSet.MergeFrom(_unknownFields, other._unknownFields);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		public void MergeFrom(pb::CodedInputStream input)
		{
			input.ReadRawMessage(this);
		}

		[global::System.Diagnostics.DebuggerNonUserCodeAttribute]
		void pb::IBufferMessage.InternalMergeFrom(ref pb::ParseContext input)
		{
			uint tag;
			// Reads until ReadTag reports the end of input with 0.
			while ((tag = input.ReadTag()) != 0)
			{
				switch (tag)
				{
					default:
						// Unknown tags are kept so that writing emits them again after the three
						// known fields.
						_unknownFields = pb::UnknownFieldSet.MergeFieldFrom(_unknownFields, ref input);
						break;
					case 10:
					{
						InstanceName = input.ReadString();
						break;
					}
					case 18:
					{
						ObserverName = input.ReadString();
						break;
					}
					case 26:
					{
						// A repeated tag 26 replaces the earlier Config value.
						Config = input.ReadString();
						break;
					}
				}
			}
		}
	}
	#endregion
}

#endregion Designer generated code
