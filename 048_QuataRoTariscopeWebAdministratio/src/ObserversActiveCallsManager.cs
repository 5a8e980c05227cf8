/*
 * Serves a sortable list of the calls currently active on a telephony device, and lets a caller
 * drop one of them. Load and DropCall both ask DevicesManager whether the device is a 3CX system.
 * If it is, the work goes through a TCXActiveCallsManager bound to that device; otherwise it goes
 * to the generic path. Sort reorders a loaded list using the column name and direction held in the
 * inherited sort state, so a caller runs Load first and then passes its result to Sort.
 */
#nullable disable
using System.Collections.Generic;
using System.Linq;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.Managers.Nodes;
using QuataRo.Tariscope.WebAdministration.Managers.Observers;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class ObserversActiveCallsManager : CookieBase<TelephonyConnection>
    {
        public object TCXConnection { get; private set; }

        public ObserversActiveCallsManager() : base("ObserversActiveCalls")
        {

        }

        /// <summary>
        /// Replaces the column map with an empty one, so this manager sets up no column entries of
        /// its own.
        /// </summary>
        public override void InitColumns()
        {
            Columns = new Dictionary<string, bool>();
        }

        /// <summary>
        /// DropCall uses the same device check, so a device whose calls were loaded through the 3CX
        /// manager also has its calls dropped through it.
        /// </summary>
        public List<TelephonyConnection> Load(string ProfileName, int DeviceID)
        {
            if (DevicesManager.Is3CX(DeviceID))
                return load3CX(DeviceID);
            else
                return load(ProfileName, DeviceID);
        }

        public void DropCall(int DeviceID, string CallID)
        {
            if (DevicesManager.Is3CX(DeviceID))
                dropCall3CX(DeviceID, CallID);
            else
                dropCall(DeviceID, CallID);
        }

        /// <summary>
        /// Each recognised column name gives a new list ordered by that property, descending when
        /// IsAsc is false. OrderBy and OrderByDescending keep equal keys in their input order, so
        /// calls with the same Status stay in the order Load returned them.
        /// </summary>
        public override List<TelephonyConnection> Sort(List<TelephonyConnection> list)
        {
            switch (SortColumnName)
            {
                case "ConnectionIdentifier":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.ConnectionIdentifier).ToList();
                    else
                        return list.OrderBy(item => item.ConnectionIdentifier).ToList();
                case "CallIdentifier":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.CallIdentifier).ToList();
                    else
                        return list.OrderBy(item => item.CallIdentifier).ToList();
                case "Direction":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Direction).ToList();
                    else
                        return list.OrderBy(item => item.Direction).ToList();
                case "Status":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Status).ToList();
                    else
                        return list.OrderBy(item => item.Status).ToList();
                case "NumberA":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.NumberA).ToList();
                    else
                        return list.OrderBy(item => item.NumberA).ToList();
                case "NumberB":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.NumberB).ToList();
                    else
                        return list.OrderBy(item => item.NumberB).ToList();
                case "ConnectTime":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.ConnectTime).ToList();
                    else
                        return list.OrderBy(item => item.ConnectTime).ToList();
                case "DisconnectTime":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.DisconnectTime).ToList();
                    else
                        return list.OrderBy(item => item.DisconnectTime).ToList();
                case "Duration":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Duration).ToList();
                    else
                        return list.OrderBy(item => item.Duration).ToList();
                case "Cost":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.Cost).ToList();
                    else
                        return list.OrderBy(item => item.Cost).ToList();
                case "FromAbonentID":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.FromAbonentID).ToList();
                    else
                        return list.OrderBy(item => item.FromAbonentID).ToList();
                case "ToTelephone":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.ToTelephone).ToList();
                    else
                        return list.OrderBy(item => item.ToTelephone).ToList();
                case "DurationLeft":
                    if (!IsAsc)
                        return list.OrderByDescending(item => item.DurationLeft).ToList();
                    else
                        return list.OrderBy(item => item.DurationLeft).ToList();
                // An unknown or unset column name returns the input list itself, not a copy and
                // not reordered, so later changes to the result also change the caller's list.
                default:
                    return list;
            }
        }

        private void dropCall(int DeviceID, string CallID)
        {
        }

        /// <summary>
        /// A new manager is built for this one drop, bound to the given device, and the call is
        /// identified by its CallID string.
        /// </summary>
        private void dropCall3CX(int DeviceID, string CallID)
        { 
            new TCXActiveCallsManager(DeviceID).Drop(CallID);
        }

        private List<TelephonyConnection> load(string ProfileName, int DeviceID)
        {
            return new List<TelephonyConnection>();
        }

        /// <summary>
        /// The using block disposes the manager as soon as Load returns, and the list it produced
        /// is what is handed back.
        /// </summary>
        private List<TelephonyConnection> load3CX(int DeviceID)
        {
            using (var manager = new TCXActiveCallsManager(DeviceID))
                return manager.Load();
        }
    }
}
