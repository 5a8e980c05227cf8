/*
 * Holds one call type's totals of duration, money and call count, read from a SQL data reader, and
 * rescales duration and money in place for display.
 */
using Microsoft.Data.SqlClient;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Models.Providers;

public class ProviderCallsResultModel
{
    public short CallType { get; set; }
    public double Duration { get; set; }
    public decimal Money { get; set; }
    public int Count { get; set; }

    public ProviderCallsResultModel()
    {
    }

    public ProviderCallsResultModel(SqlDataReader rs)
    {
        // Each column is unboxed by its exact type, so a DBNull or a column of another type throws
        // InvalidCastException; the int duration is widened to double.
        Duration = (int) rs["Duration"];
        CallType = (short) rs["CallType"];
        Money = (decimal) rs["Money"];
        Count = (int) rs["Count"];
    }

    /// <summary>
    /// Each call divides again, so two Minutes calls divide by 3600; 120 becomes 2 with Minutes and
    /// 0.002 with ThousandMinutes, while Seconds leaves it as is.
    /// </summary>
    public void ConvertDuration(DurationDisplayType type)
    {
        if (Duration == 0)
            return;

        switch (type)
        {
            case DurationDisplayType.Minutes:
                Duration /= 60d;
                break;
            case DurationDisplayType.ThousandMinutes:
                Duration /= 60000d;
                break;
            case DurationDisplayType.Seconds:
            default:
                return;
        }
    }

    /// <summary>
    /// ThousandUnits turns 2500 into 2.5; Units and any other value leave Money unchanged.
    /// </summary>
    public void ConvertMoney(MoneyDisplayType type)
    {
        if (Money == 0.0M)
            return;

        switch (type)
        {
            case MoneyDisplayType.ThousandUnits:
                Money /= 1000;
                break;

            case MoneyDisplayType.Units:
            default:
                return;
        }
    }
}
