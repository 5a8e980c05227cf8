/*
 * Value key pairing an equipment IP number with an interface number; equality and the hash both
 * use exactly these two fields, XORing their hashes.
 */
namespace NFCollector.NFClasses
{
    public struct InterfaceKey
    {
        public uint EquipmentIP;
        public int InterfaceNumber;
        public override int GetHashCode() => 
            (this.EquipmentIP.GetHashCode() ^ this.InterfaceNumber.GetHashCode());

        public override bool Equals(object obj) => 
            ((((InterfaceKey) obj).EquipmentIP == this.EquipmentIP) && (((InterfaceKey) obj).InterfaceNumber == this.InterfaceNumber));
    }
}
