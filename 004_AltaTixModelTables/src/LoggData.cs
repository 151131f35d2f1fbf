/*
 * Defines a log file header with its serial, parameter, time span and alarm limits, and the
 * time-stamped values linked to it through FileId. Filters fetch a file by ID and its values by
 * file ID.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.Linq;

namespace AltaTix.Model.Tables
{
    public class LoggFile 
    {
        public int ID { get; set; }
        public string Name { get; set; } = "";

        public int Serial { get; set; }

        public int Parameter { get; set; }

        public DateTime FromTime { get; set; }

        public DateTime ToTime { get; set; }
        public DateTime CreateTime { get; set; }

        public bool AlarmEnable { get; set; }
        public float AlarmLow { get; set; }
        public float AlarmHigh { get; set; }


    }

    public class LoggValue
    {
        public int FileId { get; set; }
        public DateTime TimeStamp { get; set; }

        public float Value { get; set; }
    }

    public static class LoggFileExtensions
    {
        public static IQueryable<LoggFile> GetById(this IQueryable<LoggFile> query, int id)
        {
            return query.Where(x => x.ID == id);
        }
    }

    public static class LoggValueExtensions
    {
        /// <summary>
        /// Values come back unordered; sort by TimeStamp for time order.
        /// </summary>
        public static IQueryable<LoggValue> GetByFileId(this IQueryable<LoggValue> query, int id)
        {
            return query.Where(x => x.FileId == id);
        }
    }
}
