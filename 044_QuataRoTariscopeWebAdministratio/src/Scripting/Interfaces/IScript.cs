/*
 * A compiled script implements this: Init receives the host, and Main takes an untyped parameter
 * object.
 */
namespace QuataRo.Tariscope.WebAdministration.Observer.Scripting.Interfaces
{
    public interface IScript
    {
        void Init(IScriptHost host);

        void Main(object Parameters);
    }
}
