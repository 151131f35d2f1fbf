/*
 * Adds composable query filters that pick devices by database ID or by device serial; both return
 * a query, not a single device.
 */
using System.Linq;

namespace AltaTix.Model.Tables
{
    public static class DeviceExtensions
    {
        public static IQueryable<Device> GetById(this IQueryable<Device> query, int id)
        {
            return query.Where(x => x.ID == id);
        }
        public static IQueryable<Device> GetBySerial(this IQueryable<Device> query, int serial)
        {
            return query.Where(x => x.Serial == serial);
        }
    }
}
