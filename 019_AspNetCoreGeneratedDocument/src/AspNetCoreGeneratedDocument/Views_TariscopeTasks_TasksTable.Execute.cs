/*
 * Renders a list of tasks as a six-column table, one row per item in Model. Each row carries the
 * task ID as data-id, and period, action type and status are converted to display text by the
 * ToPeriodDescription, ToActionDescription and ToStatusDescription methods of the page before they
 * are written.
 */
#pragma warning disable 1591

namespace AspNetCoreGeneratedDocument
{
    using QuataRo.Tariscope.WebAdministration.Resources;

    /// <summary>
    /// The rendering half of the tasks table: one row per task, with period, action and status
    /// shown through the descriptions of the other half.
    /// </summary>
    internal sealed partial class Views_TariscopeTasks_TasksTable
    {
        #pragma warning disable 1998
        public async override global::System.Threading.Tasks.Task ExecuteAsync()
        {
            WriteLiteral("<table id=\"tasksTable\">\r\n<thead><tr><th>");
            Write(Resource.Name);
            WriteLiteral("</th><th>");
            Write(Resource.Description);
            WriteLiteral("</th><th>");
            Write(Resource.Period);
            WriteLiteral("</th><th>");
            Write(Resource.Action);
            WriteLiteral("</th><th>");
            Write(Resource.Status);
            WriteLiteral("</th><th>");
            Write(Resource.LastDate);
            WriteLiteral("</th></tr></thead>\r\n<tbody>\r\n");
            // Rows keep the order of Model. An empty model gives a header row over an empty tbody.
            foreach (var item in Model)
            {
                WriteLiteral("<tr");
                // With one attribute value, a null value drops the whole data-id attribute from
                // the row tag.
                BeginWriteAttribute("data-id", " data-id=\"", 0, "\"", 0, 1);
                WriteAttributeValue("", 0, item.ID, 0, 0, false);
                EndWriteAttribute();
                WriteLiteral("><td>");
                Write(item.Name);
                WriteLiteral("</td><td>");
                Write(item.Description);
                WriteLiteral("</td><td>");
                // The description methods receive the raw field values, and Write encodes whatever
                // text they return.
                Write(ToPeriodDescription(item.Period));
                WriteLiteral("</td><td>");
                Write(ToActionDescription(item.ActionType));
                WriteLiteral("</td><td>");
                Write(ToStatusDescription(item.Status));
                WriteLiteral("</td><td>");
                // LastDate is written with its own ToString, so it includes the time as well as
                // the date.
                Write(item.LastDate);
                WriteLiteral("</td></tr>\r\n");
            }
            WriteLiteral("</tbody>\r\n</table>\r\n");
        }
        #pragma warning restore 1998
    }
}
#pragma warning restore 1591
