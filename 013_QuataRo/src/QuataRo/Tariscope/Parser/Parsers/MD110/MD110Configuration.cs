/*
 * Serializable MD 110 settings holding a list of trunk names, which the constructor starts empty.
 */
using System;
using System.Collections.Generic;

namespace QuataRo.Tariscope.Parser.Parsers.MD110
{
    /// <summary>
    /// Конфигурация АТС MD 110.
    /// </summary>
    [Serializable]
    public class MD110Configuration
    {
        public List<string> SeparatedNumbersTrunks { get; set; }

        public MD110Configuration()
        {
            SeparatedNumbersTrunks = new List<string>();
        }
    }
}
