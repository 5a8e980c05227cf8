/*
 * Create ignores Name and always returns a new DefaultKernel.
 */
using QuataRo.Tariscope.WebAdnimistration.CallBilling.Interfaces;

namespace QuataRo.Tariscope.WebAdnimistration.CallBilling.Kernels
{
    static class KernelFactory
    {
        internal static IBillingKernel Create(string Name)
        {
            return new DefaultKernel();
        }
    }
}
