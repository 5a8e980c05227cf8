/// <summary>
/// Carries a restriction's credit and debit with its type, status and class, and its category as
/// text and as an optional number.
/// </summary>
public class DepartmentCreditsVM
{
    public string CategoryID { get; set; }
    public string RestrictType { get; set; }
    public decimal Credit { get; set; }
    public decimal Debit { get; set; }
    public string RestrictStatus { get; set; }
    public int ID { get; set; }
    public string RestrictClass { get; set; }
    public int? CategoryIDNum { get; set; }
}
