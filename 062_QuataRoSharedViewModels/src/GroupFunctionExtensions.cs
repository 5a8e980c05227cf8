/*
 * Maps a GroupFunction value to its SQL keyword by reading the enum member's
 * GroupFunctionAttribute through reflection; GetSelectSqlPart uses it to wrap grouped columns.
 */
using System.Linq;

namespace QuataRo.Shared.ViewModels
{
    public static class GroupFunctionExtensions
    {
        public static string GetText(this GroupFunction function)
        {
            var memberInfo = function.GetType().GetMember(function.ToString());
            var type = typeof(GroupFunctionAttribute);
            var attribute = (GroupFunctionAttribute)memberInfo[0].GetCustomAttributes(type, false).ToList().FirstOrDefault();

            return attribute.Text;
        }
    }
}
