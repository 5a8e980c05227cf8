/*
 * Request to set one named field of one subscriber to a value of any type.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class UpdateAbonentModel
    {
        public int subscriber_id { get; set; }
        public string field_name { get; set; }
        public Object new_value { get; set; }
    }
}
