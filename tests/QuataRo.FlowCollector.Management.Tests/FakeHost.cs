/*
 * Stands in for the management host by recording each call in a public list or dictionary for the
 * tests to inspect. GetOption answers only CONNECTIONSTRINGNET, with a fixed SQL Server connection
 * string, and returns null for any other key.
 */
using System.Collections.Generic;

namespace QuataRo.FlowCollector.Management.Tests
{
    /// <summary>Records what an applet asks of its host.</summary>
    internal class FakeHost : IManagementHost
    {
        public readonly List<string> Buttons = new List<string>();
        public readonly List<string> SelectedNodes = new List<string>();
        public readonly Dictionary<string, string> TreeItems = new Dictionary<string, string>();

        public void AddButton(string key, string buttonText, ManagementButtonTypeEnum buttontype = ManagementButtonTypeEnum.Button) { Buttons.Add(key); }
        public void RemoveButton(string key) { Buttons.Remove(key); }
        public void SelectNode(string key) { SelectedNodes.Add(key); }
        public object GetOption(string key) { return key == "CONNECTIONSTRINGNET" ? "Data Source=127.0.0.1,1;Initial Catalog=FlowCollector" : null; }
        /// <summary>
        /// A repeated key overwrites the parent recorded for it.
        /// </summary>
        public void AddTreeSubitem(string key, string text, string parentKey = "") { TreeItems[key] = parentKey; }
    }
}
