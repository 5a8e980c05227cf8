/*
 * Script that imports payments from a semicolon-separated file. Init must run first to store the
 * host. Main then reads the file named by its parameter, skips the header line and adds one
 * payment per row until the host signals cancelling.
 */
using Microsoft.Data.SqlClient;
using System;
using System.IO;
using System.Linq;
using System.Text;

public class SimpleCsvPayments : IScript
{
    private IScriptHost _host;
    private IScriptDatabaseHelper _databaseHelper;

    public void Init(IScriptHost host, IScriptDatabaseHelper dbHelper)
    {
        _host = host;
    }

    public void Main(object parameters)
    {
        var lines = File.ReadAllLines(parameters.ToString(), Encoding.Default).Skip(1);
		foreach (var line in lines) 
        {
            if(_host.IsCancelling)
            {
                return;
            }
            // Fields are counted from zero: the name comes from the fourth field, the date from
            // the sixth and the amount from the seventh. Both conversions use the current culture.
            var row = CsvHelper.SplitCSV(line, ';', '\"');
            var pay = new PaymentModel
            {
                Amount=Convert.ToDecimal(row[6]),
                BankName="Bank",
                PaymentDate =Convert.ToDateTime(row[5]),
                AbonentFullName=row[3]
            };
            _host.AddPayment(pay);
        }
    }
}
