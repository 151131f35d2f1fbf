/*
 * Holds one saved dashboard: a name, its settings text, a deleted flag and the times it was last
 * selected and updated.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace AltaTix.Model.Tables
{
    public class Dashboard : IDbIdentity
    {
        public int ID { get; set; }

        public string Name { get; set; } = "";
        public string Settings { get; set; } = "";
        public bool Deleted { get; set; }
        public DateTime LastSelected { get; set; }
        public DateTime LastUpdate { get; set; }
    }
}
