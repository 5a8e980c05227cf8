/*
 * Builds byte keys that group flow records: FlowKeyBuilder joins the raw bytes of the chosen
 * template fields of a record, and FlowKey compares and hashes those bytes so that records with
 * equal field values share a dictionary entry. A key with no bytes equals no other key, so records
 * that lack every key field stay apart. IpSrcDest pairs two IPv4 addresses as a value key.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Data.SqlClient;

namespace  FlowCollector.Aggregator
{
    public struct IpSrcDest
    {
        public uint srcIP;
        public uint dstIP;

        public override int GetHashCode()
        {
            // Swapping source and destination gives the same hash, but Equals still tells the two
            // apart.
            return dstIP.GetHashCode() ^ srcIP.GetHashCode();
        }

        public override bool Equals(object obj)
        {
            IpSrcDest asd = (IpSrcDest)obj;
            return (dstIP == asd.dstIP) && (srcIP == asd.srcIP);
        }
    }

    public struct FlowKey
    {
        public byte[] key;
        private static int KeyIndex = 0;

        public FlowKey(byte[] key)
        {
            this.key = key;
        }

        /// <summary>
        /// Определяет был ли создан кдлюч по записи
        /// </summary>
        /// <returns>Истина - если был создан, нет - если отсутствует значение</returns>
        public bool HasValue()
        {
            return key.Length != 0;
        }

        public override int GetHashCode()
        {
            // An empty key takes the next value of a static counter, which wraps to 0 at
            // int.MaxValue; Equals below never matches an empty key anyway.
            if (!HasValue())
            {
                KeyIndex = KeyIndex != int.MaxValue ? KeyIndex : 0;
                return KeyIndex++;
            }
            int hash = 0;
            foreach (byte b in key)
            {
                // This parses as (hash * 31) ^ b. For the bytes {1, 2}: 0*31^1 = 1, then 1*31^2 =
                // 29.
                hash = hash * 31 ^ b;
            }
            return hash;
        }

        public override bool Equals(object obj)
        {
            FlowKey key = (FlowKey)obj;
            if (!key.HasValue())
            {
                return false;
            }
            if (key.key.Length != this.key.Length)
            {
                return false;
            }
            for (int i = 0; i < this.key.Length; i++)
            {
                if (this.key[i] != key.key[i])
                {
                    return false;
                }
            }
            return true;
        }
    }
    
    public static class FlowKeyBuilder
    {
        private const int MAX_FLOWKEY_SIZE = 1500;

        public static FlowKey GetFlowKey(FlowRecord record, IEnumerable<TemplateType> AggregateKeyFields)
        {
            int FlowIndex = 0;
            byte[] temp = new byte[MAX_FLOWKEY_SIZE];
            foreach (TemplateType type in AggregateKeyFields)
            {
                try
                {
                    byte[] field;

                    record.Fields.TryGetValue(type, out field);
                    if (field == null || field.Length == 0)
                    {
                        continue;
                    }

                    // Fields are laid end to end in list order. A copy past the 1500-byte buffer
                    // throws, the catch skips that field, and the key is cut to the bytes actually
                    // written.
                    Buffer.BlockCopy(field, 0, temp, FlowIndex, field.Length);
                    FlowIndex += field.Length;
                }
                catch
                {
                }
            }

            byte[] key = new byte[FlowIndex];
            Buffer.BlockCopy(temp, 0, key, 0, FlowIndex);
            return new FlowKey(key);
        }
    }
}
