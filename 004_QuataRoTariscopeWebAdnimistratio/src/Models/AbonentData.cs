namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    /// <summary>
    /// An ID of 0 stands for no abonent, and a PlanID of 0 for no plan.
    /// </summary>
    public class AbonentData
    {
        /// <summary>
        /// none's ID is 0 in abonents table
        /// in outgoing calls, From abonent is employee
        /// in incoming calls, To abonent is employee
        /// </summary>
        public int ID;

        /// <summary>
        /// 0 is no plan
        /// </summary>
        public int PlanID;
    }
}
