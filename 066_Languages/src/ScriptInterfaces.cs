using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Dynamic;

/// <summary>
/// Enumeration of type of payments
/// </summary>
public enum Payment
{
    /// <summary>
    /// NotSet is 0 so a payment with no type given reads as not set.
    /// </summary>
    NotSet = 0,
    Cash,
    Receipt,
    SettlementAccount,
    PaymentTerminal,
    Web,
    Sms
}

//***********  Interfaces ***********

/// <summary>
/// Scripting module requires implementation of this interface
/// </summary>
public interface IScript
{
    /// <summary>
    /// Called once before Main with the services the script may use.
    /// </summary>
    void Init(IScriptHost host, IScriptDatabaseHelper dbHelper);

    /// <summary>
    /// Entry point for one run; the host passes a file name.
    /// </summary>
    void Main(object parameters);
}

/// <summary>
/// Provides common functions to the scripting module
/// </summary>
public interface IScriptHost
{
    /// <summary>
    /// List of processed payments
    /// </summary>
    List<PaymentModel> Payments { get; set; }

    /// <summary>
    /// List of processed services
    /// </summary>
    List<ServiceModel> Services { get; set; }

    /// <summary>
    /// List of processed calls
    /// </summary>
    List<CallModel> Calls { get; set; }

    /// <summary>
    /// Raised when unattended processing error occured
    /// </summary>
    event EventHandler<ProcessErrorEventArgs> Error;

    /// <summary>
    /// Raised when new record added
    /// </summary>
    event EventHandler<ItemAddedEventArgs> ItemAdded;

    /// <summary>
    /// Raised when log event occured.
    /// </summary>
    event EventHandler<ScriptingLogEventArgs> Log;

    /// <summary>
    /// Getting property from the list of known system properties (tblConfiguration) or from runtime hash table (returns defaultValue in case the property not found)
    /// </summary>
    /// <param name="name">Name of the property</param>
    /// <param name="defaultValue">Default value (returned when property not found)</param>
    /// <returns>Property value</returns>
    object GetProperty(string name, object defaultValue = null);

    /// <summary>
    /// Stets the value of the runtime property (can be read using the GetProperty function)
    /// </summary>
    /// <param name="name">Name of the property</param>
    /// <param name="value">Value which will be returned when GetProperty function called</param>
    void SetProperty(string name, object value);

    /// <summary>
    /// Adds a new event to the HOST log file
    /// </summary>
    /// <param name="eventText">Text of the event which will be added to the log</param>
    /// <param name="eventLevel">Level of the message (see class LogLevels for details)</param>
    void AddEvent(string eventText, LogLevels eventLevel = LogLevels.Information);

    /// <summary>
    /// Adds a new call record to the host
    /// </summary>
    /// <param name="call">Call model</param>
    void AddCall(CallModel call);

    /// <summary>
    /// Adds a new service record to the host
    /// </summary>
    /// <param name="service">Service model</param>
    void AddService(ServiceModel service);

    /// <summary>
    /// Adds a new payment record to the host
    /// </summary>
    /// <param name="payment">Payment model</param>
    void AddPayment(PaymentModel payment);

    /// <summary>
    /// Getting and setting a property, which indicates to the script, that it needs to terminate its operation as soon as possible
    /// </summary>
    bool IsCancelling { get; set; }
}

/// <summary>
/// Helper interface provided by script host for working with database
/// </summary>
public interface IScriptDatabaseHelper
{
    /// <summary>
    /// Connection string used in Tariscope
    /// </summary>
    string ConnectionString { get; }

    /// <summary>
    /// Creates and returns a command for executing stored procedures
    /// </summary>
    /// <param name="commandText">Scored procedure name</param>
    /// <param name="cn">Connection</param>
    /// <param name="deriveParameters">True if parameters should be retrieved automatically from the stored procedure, False - should be specifed by hand</param>
    DbCommand GetCommand(string commandText, IDbConnection cn, bool deriveParameters = true);

    /// <summary>
    /// Creates and returns a command for execution a query
    /// </summary>
    /// <param name="commandText">Query</param>
    /// <param name="cn">Connection</param>
    DbCommand GetQuery(string commandText, IDbConnection cn);

    /// <summary>
    /// Adds a parameter to a specified command
    /// </summary>
    /// <param name="name">Name of the parameter</param>
    /// <param name="value">Value</param>
    /// <param name="cmd">Command</param>
    void AddParameter(string name, object value, IDbCommand cmd);

    /// <summary>
    /// Changes the value of an existing parameter
    /// </summary>
    /// <param name="name">Name of the parameter</param>
    /// <param name="value">Value</param>
    /// <param name="cmd">Command</param>
    void SetParameter(string name, object value, IDbCommand cmd);

    /// <summary>
    /// Gets the value of the parameter by its name
    /// </summary>
    /// <param name="name">Name of the parameter</param>
    /// <param name="cmd">Command</param>
    object GetParameter(string name, IDbCommand cmd);

    /// <summary>
    /// Gets the value of the parameter by its name
    /// </summary>
    /// <param name="index">0-based index of the parameter</param>
    /// <param name="cmd">Command</param>
    object GetParameter(int index, IDbCommand cmd);

    /// <summary>
    /// Creates and returns a connection to the database
    /// </summary>
    IDbConnection GetConnection();

    /// <summary>
    /// Executes specified query or stored procedure (based on specified connection)
    /// </summary>
    /// <param name="CommandText">Command text (query or stored procedure name)</param>
    /// <param name="cn">Connection</param>
    int ExecuteCommand(string CommandText, IDbConnection cn);
}
