/*
 * Three data roles, training, testing and prediction, numbered zero to two.
 */
namespace QuataRo.Tariscope.WebAdministration.AI.Engine.Enums
{
    public enum DataType
    {
        Train,
        Test,
        Predict
    }
}
