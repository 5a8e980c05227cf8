/*
 * Describes one backup record: its id, description, file name and record time, plus integer Type
 * and Result codes.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models
{
    public class BackupModel
    {
        public int ID { get; set; }
        public string Description { get; set; }
        public string FileName { get; set; }
        public DateTime RecDate { get; set; }
        public int Type { get; set; }
        public int Result { get; set; }
    }
}
