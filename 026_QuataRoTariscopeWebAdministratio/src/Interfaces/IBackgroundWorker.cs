/*
 * Contract for a disposable worker bound to a connection and a device that runs asynchronously.
 */
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.TCX.Interfaces
{
    public interface IBackgroundWorker : System.IDisposable
    {
        TCX.TCXConnection Connection { get; set; }
        int DeviceID { get; set; }
        Task<int> DoWork();
		string GetLogInformation(int i);
    }
}
