/*
 * Ensures that the tax integration's tables and views exist. Tables go through
 * CreateTableIfNeeded, where the server checks OBJECT_ID and runs the CREATE in one statement.
 * Views go through CreateViewIfNeeded, which first asks DBModel whether the view exists. Each
 * public method handles one object, so callers must create the views after the tables they join:
 * viExempLinks after SureTaxExemptions and SureTaxExemptionsLink, and viSTLinks after
 * SureTaxServices and SureTaxLink.
 */
using Microsoft.Data.SqlClient;
using TaxRatingService.DbModel;

namespace TaxRatingService
{
    /// <summary>
    /// Creates the tax integration's own tables and views when they are missing, with the columns
    /// that DBModel reads and writes. Existing objects are left as they are.
    /// </summary>
    public class DBInit
    {
        private static void CreateTableIfNeeded(string name, string create)
        {
            using (var conn = new SqlConnection(DBModel.ConnectionString))
            {
                conn.Open();
                // The create text is passed as a parameter and run by EXEC, so the check and the
                // creation happen in one round trip. The 'U' type limits the lookup to user
                // tables.
                var cmd = new SqlCommand("IF OBJECT_ID(@name, 'U') IS NULL EXEC(@create)", conn);
                cmd.Parameters.AddWithValue("@name", name);
                cmd.Parameters.AddWithValue("@create", create);
                cmd.ExecuteNonQuery();
            }
        }

        private static void CreateViewIfNeeded(string name, string create)
        {
            // IsViewExist returns a string that is compared exactly with "true"; any other text
            // leads to the CREATE VIEW being run.
            if (new DBModel().IsViewExist(name) == "true")
                return;
            new DBModel().ExecuteSqlCommand(create);
        }

        public void InitializeSureTaxExemptionsTableIfNeeded()
        {
            CreateTableIfNeeded("SureTaxExemptions",
                "CREATE TABLE SureTaxExemptions(ID int IDENTITY(1,1) PRIMARY KEY, EKey nvarchar(50) NOT NULL, DescriptionE nvarchar(500) NULL)");
        }

        public void InitializeSureTaxExemptionsLinkTableIfNeeded()
        {
            CreateTableIfNeeded("SureTaxExemptionsLink",
                "CREATE TABLE SureTaxExemptionsLink(ID int IDENTITY(1,1) PRIMARY KEY, ExemptionID int NOT NULL, AbonentID int NOT NULL)");
        }

        public void InitializeSureTaxExLinkViewTableIfNeeded()
        {
            // The inner joins drop link rows whose exemption or subscriber row no longer exists.
            CreateViewIfNeeded("viExempLinks",
                "CREATE VIEW viExempLinks AS SELECT L.ExemptionID, L.AbonentID, A.LastName, E.EKey, E.DescriptionE " +
                "FROM SureTaxExemptionsLink AS L JOIN SureTaxExemptions AS E ON E.ID = L.ExemptionID JOIN Abonents AS A ON A.ID = L.AbonentID");
        }

        public void InitializeSureTaxServicesTableIfNeeded()
        {
            CreateTableIfNeeded("SureTaxServices",
                "CREATE TABLE SureTaxServices(ID int IDENTITY(1,1) PRIMARY KEY, TaxKey nvarchar(50) NOT NULL, DescriptionT nvarchar(500) NULL)");
        }

        public void InitializeSureTaxLinkTableIfNeeded()
        {
            CreateTableIfNeeded("SureTaxLink",
                "CREATE TABLE SureTaxLink(ID int IDENTITY(1,1) PRIMARY KEY, STServiceID int NOT NULL, TSServiceID int NOT NULL)");
        }

        public void InitializeSureTaxLinkViewTableIfNeeded()
        {
            // The aliases TSID, TSName, STID, SureTaxServiceKey and SureTaxServiceDescription are
            // the column names that RelatedServicesModel reads.
            CreateViewIfNeeded("viSTLinks",
                "CREATE VIEW viSTLinks AS SELECT L.TSServiceID AS TSID, S.Name AS TSName, L.STServiceID AS STID, " +
                "T.TaxKey AS SureTaxServiceKey, T.DescriptionT AS SureTaxServiceDescription " +
                "FROM SureTaxLink AS L JOIN Services AS S ON S.ID = L.TSServiceID JOIN SureTaxServices AS T ON T.ID = L.STServiceID");
        }

        /// <summary>
        /// The table gets its one row (ID 1) at creation, because SetCredentials only updates it.
        /// </summary>
        public void InitializeSureTaxCredentialsTableIfNeeded()
        {
            // The INSERT runs in the same EXEC batch only when the table is missing, so an
            // existing table keeps its row and values.
            CreateTableIfNeeded("SureTaxCredentials",
                "CREATE TABLE SureTaxCredentials(ID int PRIMARY KEY, BUnit nvarchar(100) NULL, Client nvarchar(100) NULL, Validation nvarchar(100) NULL, Hlink nvarchar(500) NULL); " +
                "INSERT INTO SureTaxCredentials(ID, BUnit, Client, Validation, Hlink) VALUES (1, '', '', '', '')");
        }
    }
}
