using System;

namespace QuataRo.Tariscope.DataSource.Radius
{
    /// <summary>
    /// Settings of the RADIUS accounting data source of an observer profile, stored as XML in
    /// the profile like the other source settings.
    /// </summary>
    [Serializable]
    public class RadiusAccountingSourceSettings
    {
    }
}
