/*
 * Serializable parser settings with one flag, off by default, that turns on raw-row SQL storage.
 */
using System;
namespace QuataRo.Tariscope.Parser
{
    [Serializable]
    public class CDRFormatASBCE
    {
        private bool _createTable = false;
        public bool CrateTable
        {
            get { return _createTable; }
            set { _createTable = value; }
        }
    }
}
