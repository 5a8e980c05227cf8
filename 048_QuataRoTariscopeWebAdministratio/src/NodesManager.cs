/*
 * Static wrappers over the data layer's Nodes class. Each opens a connection for one call and
 * disposes it when done.
 */
using System.Collections.Generic;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public class NodesManager
    {
        public static IEnumerable<Node> GetAll()
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                DAL.Nodes nodeManager = new DAL.Nodes(conn);
                // The loaded result is returned from inside the using block, so the connection is
                // disposed as the method returns.
                return nodeManager.Load();
            }
        }

        /// <summary>
        /// Passes both the node name and the PBX name to the data layer in a single Add call.
        /// </summary>
        public static void CreateNodeWithDefaultPbx(string nodeName, string pbxName)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                DAL.Nodes nodeManager = new DAL.Nodes(conn);
                nodeManager.Add(nodeName, pbxName);
            }
        }

        public static void RenameNode(int nodeId, string newName)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                DAL.Nodes nodeManager = new DAL.Nodes(conn);
                nodeManager.Save(nodeId, newName);
            }
        }

        /// <summary>
        /// All deletions share one connection, but a new Nodes wrapper is created for each id and
        /// each delete is a separate call.
        /// </summary>
        public static void DeleteNodesById(params int[] nodeIds)
        {
            using (var conn = TariscopeSettings.Connection.GetConnection())
            {
                foreach (int nodesId in nodeIds)
                {
                    //Не удаляем запись по-умолчанию
                    if (nodesId <= 0)
                        continue;

                    DAL.Nodes nodeManager = new DAL.Nodes(conn);
                    nodeManager.Delete(nodesId);
                }
            }
        }
    }
}
