/*
 * Lists PBXs with display names built from each PBX's name and its node's name.
 */
using System.Data.Common;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.WebAdministration.Settings;

namespace QuataRo.Tariscope.WebAdministration.Managers.Base
{
    public class PBXnodes
    {
        #region Properties

        public int ID;
        public string PBXnodeName;

        #endregion

        #region Ctors

        public PBXnodes()
        {
            this.ID = 0;
            this.PBXnodeName = "";
        }

        #endregion

        /// <summary>
        /// The inner join leaves out PBXs that have no matching node. Each name is the PBX name, a
        /// hyphen, then the node name, so PBX Main on node HQ becomes Main-HQ. A new object is
        /// created after each row, so list entries are distinct.
        /// </summary>
        public System.Collections.Generic.List<PBXnodes> GetPBXNodeList()
        {
            PBXnodes pbxNode = new PBXnodes();
            System.Collections.Generic.List<PBXnodes> pbxNodeList = new System.Collections.Generic.List<PBXnodes>();
            using (SqlConnection connection = TariscopeSettings.Connection.GetConnection())
            {
	            using (SqlDataReader reader = MSSQL.NewQuery(connection,
		                   "SELECT P.ID, (P.NAME + '-' + N.Name) AS FullName FROM PBXs AS P JOIN Nodes AS N ON N.ID = P.NodeID",
		                   30).ExecuteReader())
	            {
		            while (reader.Read())
		            {
			            pbxNode.ID = (int) reader["ID"];
			            pbxNode.PBXnodeName = (string) reader["FullName"];
			            pbxNodeList.Add(pbxNode);
			            pbxNode = new PBXnodes();
		            }
	            }
            }

            return pbxNodeList;
        }
    }
}
