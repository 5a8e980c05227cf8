/*
 * Turns GroupFunction and Condition values into their attribute text by reflecting over the enum
 * member with the same name.
 */
using System.Reflection;

public static class EnumExtensions
{
    /// <summary>
    /// Gets the text as defined in the <see cref="GroupFunctionAttribute"/>.
    /// </summary>
    public static string GetText(this GroupFunction function)
    {

        var member = function.GetType().GetMember(function.ToString());
        var attributeType = typeof(GroupFunctionAttribute);

        var attributes = member[0].GetCustomAttributes(attributeType, false);

        var attribute = (GroupFunctionAttribute)attributes[0];

        return attribute.Text;
    }

    public static string GetCondition(this Condition enumType)
    {
        // Only the first member and first attribute are read, so a value with no named member or
        // no attribute throws instead of returning null.
        return ((ConditionAttribute)typeof(Condition).GetMember(enumType.ToString())[0].GetCustomAttributes(typeof(ConditionAttribute), false)[0]).Text;
    }
}
