/*
 * A generic contract for types that produce a body of type T through GetBody.
 */
using System.ComponentModel.DataAnnotations;

namespace QuataRo.Tariscope.WebAdministration.TelephoneCodes.Models.Wrappers
{
    public interface IGetBody<T>
    {
        public T GetBody();
    }
}
