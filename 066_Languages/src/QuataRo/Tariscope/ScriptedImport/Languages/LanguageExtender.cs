/*
 * Acts as the host object a running import script calls back into: scripts hand it calls, payments
 * and services, send log text, keep named properties and build SQL Server commands through it.
 * Each Add method raises ItemAdded so a listener decides per item. Items it marks Deferred are
 * kept in the matching list, and Cancel sets IsCancelling. ConnectionString is mirrored into the
 * property dictionary.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.Data.SqlClient;
using QuataRo.Tariscope.Common;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

namespace QuataRo.Tariscope.ScriptedImport.Languages;

public class LanguageExtender : IScriptHost, IScriptDatabaseHelper
{
    private string _cn;
    /// <summary>
    /// Named values that scripts write with SetProperty and read with GetProperty, using the
    /// dictionary's default case-sensitive key match.
    /// </summary>
    private readonly Dictionary<string, object> _variables = new Dictionary<string, object>();
    public List<CallModel> Calls { get; set; } = new List<CallModel>();
    public List<PaymentModel> Payments { get; set; } = new List<PaymentModel>();
    public List<ServiceModel> Services { get; set; } = new List<ServiceModel>();

    public LanguageExtender() { }

    public event EventHandler<ProcessErrorEventArgs> Error;
    public event EventHandler<ItemAddedEventArgs> ItemAdded;
    public event EventHandler<ScriptingLogEventArgs> Log;

    public string ConnectionString
    {
        get
        {
            return _cn;
        }
        set
        {
            _cn = value;
            // Mirroring the value here lets it be found by key, e.g. when the dictionary is read
            // directly rather than through GetProperty.
            _variables["ConnectionString"] = value;
        }
    }

    public bool IsCancelling { get; set; }

    public void AddCall(CallModel call)
    {
        ItemAddedEventArgs e = new ItemAddedEventArgs(call);
        // The handler fills in e before the checks below. With no subscriber, Deferred and Cancel
        // keep their initial values.
        ItemAdded?.Invoke(this, e);

        if (e.Deferred)
        {
            Calls.Add(call);
        }

        // Cancel only ever sets the flag to true; nothing in this class resets it.
        if (e.Cancel)
        {
            IsCancelling = true;
        }
    }

    /// <summary>
    /// Report an event that occurred during script execution
    /// </summary>
    public void AddEvent(string eventText, LogLevels eventLevel = LogLevels.Trace)
    {
        Log?.Invoke(this, new ScriptingLogEventArgs(eventText, eventLevel));
    }

    public void AddParameter(string name, object value, IDbCommand cmd)
    {
        IDbDataParameter p = cmd.CreateParameter();
        p.ParameterName = name;
        p.Value = value;
        cmd.Parameters.Add(p);
    }

    public void AddPayment(PaymentModel payment)
    {
        ItemAddedEventArgs e = new ItemAddedEventArgs(payment);
        ItemAdded?.Invoke(this, e);

        if (e.Deferred)
        {
            Payments.Add(payment);
        }

        if (e.Cancel)
        {
            IsCancelling = true;
        }
    }

    public void AddService(ServiceModel service)
    {
        ItemAddedEventArgs e = new ItemAddedEventArgs(service);
        ItemAdded?.Invoke(this, e);

        if (e.Deferred)
        {
            Services.Add(service);
        }

        if (e.Cancel)
        {
            IsCancelling = true;
        }
    }

    int IScriptDatabaseHelper.ExecuteCommand(string commandText, IDbConnection cn)
    {
        // The as cast turns any connection that is not a SqlConnection into null before
        // MSSQL.NewCommand sees it.
        return MSSQL.NewCommand(cn as SqlConnection, commandText, false).ExecuteNonQuery();
    }

    DbCommand IScriptDatabaseHelper.GetCommand(string commandText, IDbConnection cn, bool deriveParameters = true)
    {
        return MSSQL.NewCommand(cn as SqlConnection, commandText, deriveParameters);
    }

    DbCommand IScriptDatabaseHelper.GetQuery(string commandText, IDbConnection cn)
    {
        return MSSQL.NewQuery(cn as SqlConnection, commandText, 30);
    }

    void IScriptDatabaseHelper.SetParameter(string name, object value, IDbCommand cmd)
    {
        (cmd.Parameters[name] as IDbDataParameter).Value = value;
    }

    object IScriptDatabaseHelper.GetParameter(string name, IDbCommand cmd)
    {
        return (cmd.Parameters[name] as IDbDataParameter).Value;
    }

    object IScriptDatabaseHelper.GetParameter(int index, IDbCommand cmd)
    {
        // The cast to IList allows lookup by position, since the parameter collection's own
        // indexer takes a name.
        return (((IList)cmd.Parameters)[index] as IDbDataParameter).Value;
    }

    IDbConnection IScriptDatabaseHelper.GetConnection()
    {
        // Each call builds a separate connection from the stored string.
        return MSSQL.GetNewConnection(_cn);
    }
    public object GetProperty(string name, object defaultValue = null)
    {
        // Matched case-insensitively against the field, so SetProperty("ConnectionString", x)
        // changes only the dictionary and this still returns the field.
        if (string.Compare(name, "ConnectionString", true) == 0)
            return _cn;

        // An unknown name gives defaultValue, which is null unless the caller passes one.
        if (!_variables.ContainsKey(name))
            return defaultValue;

        return _variables[name];
    }

    public void SetProperty(string name, object value)
    {
        _variables[name] = value;
    }
}
