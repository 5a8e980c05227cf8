using System;

namespace QuataRo.Tariscope.WebAdministration.Share
{
    /// <summary>
    /// Calculo del porciento de desviación
    /// </summary>
    public static class Deviation
    {
        /// <summary>
        /// Calcula la desviación teniendo como parámetros el valor medido y el valor real
        /// </summary>
        /// <param name="MeasuringValue"></param>
        /// <param name="TrueValue"></param>
        /// <returns></returns>
        public static float Calculate(float MeasuringValue, float TrueValue)
        {
            // Equal values, including both zero, count as no deviation.
            if ((MeasuringValue == 0 && TrueValue == 0) || MeasuringValue == TrueValue)
            {
                return 0;
            }

            float diff = Math.Abs(MeasuringValue - TrueValue);
            // When TrueValue is zero or negative the deviation is reported as 100 percent
            // regardless of the difference.
            float deviation = 100;
            if (TrueValue > 0)
            {
                try
                {
                    // Example: measured 110, true 100 gives 10 / 100 * 100 = 10.
                    deviation = diff / TrueValue * 100;
                }
                catch
                {
                }
            }
            return deviation;
        }
    }
}
