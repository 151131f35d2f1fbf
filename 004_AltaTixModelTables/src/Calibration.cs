/*
 * Describes one stored calibration of a sensor against a reference, with tolerances and a stored
 * pass flag. It also adds query helpers that filter calibrations by sensor serial, type or ID. The
 * helpers return IQueryable, so their filters join the caller's database query and run only when
 * it is enumerated.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using static AltaTix.Model.Tables.HsContext;

namespace AltaTix.Model.Tables
{
    public class Calibration : IDbIdentity
    {
        public int ID { get; set; }

        public DateTime Date { get; set; }

        public string ReferenceInfo { get; set; } = "";
        public string Environment { get; set; } = "";
        public string Comment { get; set; } = "";

        public int SensorSerial { get; set; }
        public int SensorTyp { get; set; }
        public float Value { get; set; }

        public int ReferenceSerial { get; set; }
        public float Reference { get; set; }

        public float NegTolerance { get; set; }
        public float PosTolerance { get; set; }
        public int ToleranceMode { get; set; }
        public int CalibrationTyp { get; set; }
        /// <summary>
        /// Stored as given; nothing here derives it from Value, Reference or the tolerances.
        /// </summary>
        public bool Result { get; set; }
    }

    public static class CalibrationExtensions
    {
        /// <summary>
        /// Sorted by ID so repeated calls return rows in the same order.
        /// </summary>
        public static IQueryable<Calibration> GetBySerial( this IQueryable<Calibration> query, int serial, int typ)
        {
            return query.Where(x => x.SensorSerial == serial && x.SensorTyp == typ)
                        .OrderBy(x => x.ID);
        }
        public static IQueryable<Calibration> GetBySerial(this IQueryable<Calibration> query, int serial)
        {
            return query.Where(x => x.SensorSerial == serial)
                        .OrderBy(x => x.ID);
        }
        public static IQueryable<Calibration> GetById(this IQueryable<Calibration> query, int id)
        {
            return query.Where(x => x.ID == id);
        }
        /// <summary>
        /// Each serial appears once, in ascending order; the sort comes after Distinct because
        /// Distinct does not keep order.
        /// </summary>
        public static IQueryable<int> GetSerials(this IQueryable<Calibration> query, int typ)
        {
            return query.Where(x => x.SensorTyp == typ)
                        .Select(x => x.SensorSerial)
                        .Distinct().OrderBy(x => x);
        }
   }
}
