/*
 * Dashboard widget that sorts work orders into three lists: new, in progress and expired. Update
 * rebuilds all three lists on every call from details read over a short-lived connection from
 * TariscopeSettings. It then filters the details by state and by the IsExpired check. Orders in
 * any other state go into none of the lists.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Dashboard.Base;
using QuataRo.Tariscope.WebAdministration.Dashboard.Configurations;
using QuataRo.Tariscope.WebAdministration.Dashboard.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Dashboard.Widgets
{
    public class WorkOrdersWidget : WidgetBase
    {
        public List<WorkOrder> New { get; set; }
        public List<WorkOrder> InAction { get; set; }
        public List<WorkOrder> Expired { get; set; }

        public WorkOrdersWidget() : this(-1)
        {
        }

        public WorkOrdersWidget(int ID)
        {
            this.ID = ID;
            Version = "0.0.1";
            Author = "QuataRo";
            Name = Resource.WorkOrdersWidgetName;
            Title = Name;
            Description = Resource.WorkOrdersWidgetDesc;
            IsStatic = false;
            IsRemovable = true;
            HasConfiguration = false;
            IsService = false;
            HasUpdateAnimation = true;
        }
        public override string GetUID()
        {
            return "{EAAFC1B0-F79A-47ED-B1E3-745CB56F0CAE}";
        }
        public override void Update()
        {
            New = new();
            InAction = new();
            Expired = new();
            List<WorkOrder> All = new();
            // The connection is disposed as soon as the details are read, so the filtering below
            // works only on the list held in memory.
            using (SqlConnection Connection = TariscopeSettings.Connection.GetConnection())
            {
                All = WorkOrders.Instance(Connection).Details();
            }
            // New orders are taken regardless of expiry, while in-action orders are split between
            // InAction and Expired by IsExpired, which is called once for each list.
            New.AddRange(All.Where(x => x.State == OrderStateEnum.NewOrder));
            InAction.AddRange(All.Where(x => x.State == OrderStateEnum.InAction && !x.IsExpired()));
            Expired.AddRange(All.Where(x => x.State == OrderStateEnum.InAction && x.IsExpired()));
        }
    }
}
