/*
 * Runs the CSV payment import script against a temporary semicolon-separated file and checks what
 * it hands to a recording host. The constructor switches the current culture to invariant before
 * writing the file. Dispose restores the culture captured at construction and deletes the file, so
 * amounts and dates in the file are read the same on any machine. Each test builds a fresh Host,
 * calls Init and then Main with the file path, and inspects host.Payments.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using Xunit;

public class SimpleCsvPaymentsTests : IDisposable
{
    /// <summary>
    /// Collects what the script hands over, as the import host does.
    /// </summary>
    private class Host : IScriptHost
    {
        public List<PaymentModel> Payments { get; set; } = new List<PaymentModel>();
        public List<ServiceModel> Services { get; set; } = new List<ServiceModel>();
        public List<CallModel> Calls { get; set; } = new List<CallModel>();
        public bool IsCancelling { get; set; }
        /// <summary>
        /// Event accessors are empty, so subscriptions are dropped, and GetProperty only returns
        /// the caller's default.
        /// </summary>
        public event EventHandler<ProcessErrorEventArgs> Error { add { } remove { } }
        public event EventHandler<ItemAddedEventArgs> ItemAdded { add { } remove { } }
        public event EventHandler<ScriptingLogEventArgs> Log { add { } remove { } }
        public object GetProperty(string name, object defaultValue = null) => defaultValue;
        public void SetProperty(string name, object value) { }
        public void AddEvent(string eventText, LogLevels eventLevel = LogLevels.Information) { }
        public void AddCall(CallModel call) => Calls.Add(call);
        public void AddService(ServiceModel service) => Services.Add(service);
        public void AddPayment(PaymentModel payment) => Payments.Add(payment);
    }

    private readonly string file = Path.GetTempFileName();
    /// <summary>
    /// Field initializers run before the constructor body, so this captures the culture in force
    /// before the constructor switches it.
    /// </summary>
    private readonly CultureInfo culture = CultureInfo.CurrentCulture;

    public SimpleCsvPaymentsTests()
    {
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture;
        // A header row and two data rows: the first name is quoted because it contains the
        // separator, and the second amount has no decimal part.
        File.WriteAllLines(file, new[]
        {
            "No;Account;Bank;Name;Purpose;Date;Amount",
            "1;A1;B;\"Smith; John\";Fee;2024-05-10;12.50",
            "2;A2;B;Doe Jane;Fee;2024-05-11;3",
        });
    }

    [Fact]
    public void Main_AddsOnePaymentPerRowAfterTheHeader()
    {
        var host = new Host();
        var script = new SimpleCsvPayments();
        script.Init(host, null);

        script.Main(file);

        // Three lines give two payments, so the header row is not imported, and the quoted "Smith;
        // John" stays one field with its quotes removed.
        Assert.Equal(2, host.Payments.Count);
        Assert.Equal("Smith; John", host.Payments[0].AbonentFullName);
        Assert.Equal(12.50M, host.Payments[0].Amount);
        Assert.Equal(new DateTime(2024, 5, 10), host.Payments[0].PaymentDate);
        Assert.Equal("Bank", host.Payments[0].BankName);
        Assert.Equal("Doe Jane", host.Payments[1].AbonentFullName);
    }

    [Fact]
    public void Main_StopsWhenTheHostIsCancelling()
    {
        // Cancellation is requested before Main starts, so not even the first row may be added.
        var host = new Host { IsCancelling = true };
        var script = new SimpleCsvPayments();
        script.Init(host, null);

        script.Main(file);

        Assert.Empty(host.Payments);
    }

    public void Dispose()
    {
        CultureInfo.CurrentCulture = culture;
        File.Delete(file);
    }
}
