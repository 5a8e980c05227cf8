using System;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Models
{
    /// <summary>
    /// Tariffication and Limiting hold 0 to 2 as the comments below list; any other value has no
    /// listed meaning.
    /// </summary>
    public class ConstantSettings
    {
        public DateTime LockDate;

        /// <summary>
        /// 0  تماس های داخلی تعرفه گذاری می شوند
        /// 1  تماس های داخلی از مجموع قفلی شدن تماس ها کسر می گردند ولی تعرفه گذاری نمی شوند‌
        /// 2  تماس های داخلی نادیده گرفته می شوند
        /// </summary>
        public int Tariffication;

        /// <summary>
        /// 0  تماس های گذشته پس از این تاریخ محاسبه شوند
        /// 1  تماسهای بعد از تاریخ جمع قفلی (بی آر جی) شوند
        /// 2  کل حسابی میزان مجموع خرج بروز می شود
        /// </summary>
        public int Limiting;

        public bool ConvertInternalToLocal;

        public bool UserOriginalForLocalSearch;

        public bool AddZeroToCLID;

        /// <summary>
        /// 0  USD
        /// 1  ???
        /// 2  EUR
        /// 3  BDT
        /// </summary>
        public int MainCurrency;

        public string KernelName;
        public bool UpdateAccounts;


        /// <summary>
        /// KernelName is never null after construction; every other string field starts null.
        /// </summary>
        public ConstantSettings()
        {
            KernelName = "default";
        }
    }
}
